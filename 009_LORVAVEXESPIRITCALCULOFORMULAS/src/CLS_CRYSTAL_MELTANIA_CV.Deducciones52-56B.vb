' Computes payroll deduction concepts by reading and writing the Total, Exento and Gravado values
' of entries in the concept collection, keyed by codes such as "52", "53" or "56". None of the
' functions returns a value, so every result reaches the caller only through these writes. Several
' functions read totals that other concepts set, so they depend on call order: d_53D reads "53",
' d_55 reads "52" and "51", and d_52 writes "52A", which d_52A keeps unless that entry was
' captured. In almost every function a captured entry ("Capturado") takes its amount from Cap1,
' Cap2 or Cap3 and skips the formula. Each function catches its own exceptions, shows the message
' in a MessageBox and returns, leaving any totals it had already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_NOMINA
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_UTILERIAS

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds the "52" total from five parts, each a rate times a daily base times a count of days,
    ''' and stores two of those parts in "52A" as well. The rates come from the newest dbPORCIMSS
    ''' row, and the day counts come from the period's day concepts minus incapacity-type days.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Dim cCON As CLS_CONCEPTO
        Dim cNOMINA, cTRAB As CLS_TRABAJADORc
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cANUALES As CLS_COLLECTION_CONCEPTOS
        Dim qrynomina As DataRow()
        Dim dr As DataRow
        Dim cpt As Double
        Dim pdt As Double
        Dim crpt As Double
        Dim ivt As Double
        Dim cvt As Double
        Dim base As Double
        Dim cvst As Integer
        Dim ivst As Integer
        Dim uma As Double
        Dim sueldo_minimo As Double
        Dim imss, imssp, imssp1, infonavit, vejez As Double
        Dim dinc_base As Integer
        Dim Dmes As Integer
        Dim dnom, dinc, dp As Integer
        Dim dnominimss As Integer
        Dim dfaltamensual As Integer
        Dim dfaltasanterior As Integer
        Dim dbimss As Integer
        Dim dbimssp As Integer
        Dim dbimssp1 As Integer
        Dim dbinfonavit As Integer
        Dim dbvejez As Integer
        Dim DiasAntes As Integer
        Dim aplicaParaDiasAnteriores As Integer
        Dim DIngMes As Integer
        Dim DiasSeptimoNomina As Integer
        Try
            cCONCEPTOS = mCONCEPTOS
            cTRAB = mTRABAJADOR
            cANUALES = mANUALES
            ' Picks UMA_Diario when the concept is flagged AplicaUma = "SI", and SalarioMinimoDf
            ' otherwise. This daily unit is used both as the threshold and as the cap in the parts
            ' below.
            uma = IIf(cCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            sueldo_minimo = IIf(cCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Ndias_mes As Integer
            ' Days in the period's starting month, used only to test for a 31-day month in the
            ' extra-day rule below.
            Ndias_mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            '####################    dias no trabajados mes anterior ##################################
            dfaltasanterior = mANUALES("DAUS").AcumuladoMensual
            ' Net absences carried over from the month: accumulated DAUS minus the accumulated
            ' DINCAP, DIASM and DIAST days, so that incapacity-type days are not counted twice.
            dfaltasanterior = dfaltasanterior - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)

            ' A count of seven or more takes seven days off the previous-month figure; otherwise
            ' the carried-over count is reset to zero.
            If DiasSeptimoNomina >= 7 Then
                dfaltasanterior = dfaltasanterior - 7
            Else
                dfaltasanterior = 0
            End If

            '####################  dias no trabajados mes  ##################################
            dfaltamensual = cCONCEPTOS("DAUS").Total
            dfaltamensual = dfaltamensual - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total)

            dnominimss = dfaltasanterior + dfaltamensual
            ' Clamps the combined count at zero, because subtracting incapacity days can make it
            ' negative.
            dnominimss = IIf(dnominimss < 0, 0, dnominimss)


            ' Base day count for the period, DVIG plus DPEND.
            dp = (cCONCEPTOS("DVIG").Total + cCONCEPTOS("DPEND").Total)
            aplicaParaDiasAnteriores = 0

            ' Adds one day when all of these hold: a 31-day month, a period category starting with
            ' "Q" or "M", a month-end period, a "C" factor category, PagoConfianza set, and
            ' operacion "N". This lets the 31st be covered when periods are counted in 30-day
            ' months.
            If (Ndias_mes = 31) And (Left(mPERIODO.Categoria, 1) = "Q" Or Left(mPERIODO.Categoria, 1) = "M") And mPERIODO.IsMesFin And cTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                aplicaParaDiasAnteriores = 1
            End If

            Dim PORCIMSS As Double
            Dim Cpanterioyactual As Double
            Dim Cpactualysiguiente As Double

            cCON = mCONCEPTOS("52")

            dp = dp + aplicaParaDiasAnteriores

            ' Day counts per part, for example dp 15 with one incapacity day and two net absences.
            ' dbimss, dbimssp and dbinfonavit become 14, while dbvejez and dbimssp1 also subtract
            ' absences and become 12.
            dbimss = dp - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total)
            dbimssp = dp - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total)
            dbinfonavit = dp - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total)
            dbvejez = dp - dfaltamensual - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total)
            dbimssp1 = dp - dfaltamensual - (cCONCEPTOS("DINCAP").Total + cCONCEPTOS("DIASM").Total + cCONCEPTOS("DIAST").Total)

            ' Negative day counts are clamped to zero so that no part can come out negative.
            dbimss = IIf(dbimss < 0, 0, dbimss)
            dbimssp = IIf(dbimssp < 0, 0, dbimssp)
            dbinfonavit = IIf(dbinfonavit < 0, 0, dbinfonavit)
            dbvejez = IIf(dbvejez < 0, 0, dbvejez)
            dbimssp1 = IIf(dbimssp1 < 0, 0, dbimssp1)

            ' For a captured entry the first nonzero of Cap1, Cap2 and Cap3 wins, and 0 is used
            ' when all are zero. Only a Cap1 amount is also added to the DNOM total.
            If cCON.Capturado Then
                If cCON.Cap1 <> 0 Then
                    cCON.Total = cCON.Cap1
                    mCONCEPTOS("DNOM").Total += cCON.Cap1
                ElseIf cCON.Cap2 <> 0 Then
                    cCON.Total = cCON.Cap2
                ElseIf cCON.Cap3 <> 0 Then
                    cCON.Total = cCON.Cap3
                Else
                    cCON.Total = 0
                End If

            Else
                ' Workers whose daily wage is at or below SalarioMinimoDf get a zero "52" total,
                ' and "52A" is left unchanged for them.
                If cTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    cCONCEPTOS("52").Total = 0
                Else

                    Cpanterioyactual = (((cCONCEPTOS("DVAC").Total * cCONCEPTOS("21").Total) + cCONCEPTOS("30").Total) / 365)
                    Cpactualysiguiente = ((cCONCEPTOS("10").Total + cCONCEPTOS("19").Total + cCONCEPTOS("18").Total + cCONCEPTOS("17").Total + cCONCEPTOS("45").Total) / dp)
                    base = cTRAB.SueldoIntegrado

                    ' Selects rate rows whose FECHA is not after now, newest first, so row 0 holds
                    ' the current rates. With no rows every rate stays 0 and each part evaluates
                    ' to 0. A null column also reads as 0.
                    qrynomina = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
                    If qrynomina.Length > 0 Then
                        dr = qrynomina(0)
                        cpt = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                        pdt = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                        crpt = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                        ivt = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                        cvt = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                        cvst = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                        ivst = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                    End If

                    ' This part charges only the amount above three times the daily unit. For
                    ' example, with base 500, uma 100, cpt 1.1 and 14 days, the result is (500 −
                    ' 300) × 0.011 × 14 = 30.8. A base under the threshold gives a negative value,
                    ' which the next line resets to 0.
                    imss = ((base - (uma * 3)) * (cpt / 100)) * dbimss
                    If imss < 0 Then
                        imss = 0
                    End If
                    ' These two parts apply their rate to the full integrated wage with no
                    ' threshold.
                    imssp = ((base) * (pdt / 100)) * dbimssp
                    infonavit = ((base) * (crpt / 100)) * dbinfonavit

                    ' Caps the wage used at ivst times the unit. For example, with ivst 25 and uma
                    ' 100 any wage of 2500 or more is charged as 2500, and a lower wage is charged
                    ' as it stands.
                    If cTRAB.SueldoIntegrado >= (ivst * uma) Then

                        vejez = ((uma * ivst * (ivt / 100)) * dbvejez)
                    Else
                        vejez = ((cTRAB.SueldoIntegrado) * (ivt / 100)) * dbvejez
                    End If

                    ' Same cap rule as above, using cvst and cvt for the fifth part.
                    If cTRAB.SueldoIntegrado >= (cvst * uma) Then
                        imssp1 = ((uma * cvst * (cvt / 100)) * dbimssp1)
                    Else
                        imssp1 = ((cTRAB.SueldoIntegrado) * (cvt / 100)) * dbimssp1
                    End If


                    If imss < 0 Then
                        imss = 0
                    End If

                    ' "52" receives the sum of all five parts, and "52A" receives the two capped
                    ' parts so they can be reported on their own.
                    cCONCEPTOS("52").Total = imss + imssp + infonavit + vejez + imssp1
                    cCONCEPTOS("52A").Total = vejez + imssp1

                End If

            End If

        Catch ex As Exception
            ' The exception is swallowed after the message is shown, so totals written before the
            ' failure remain as they are.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured "52A" replaces the value d_52 wrote with Cap1. Exento and Gravado are zeroed in
    ''' every case, so the amount counts as neither.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If

                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 when "52D" is captured and otherwise keeps the existing total. Exento and Gravado
    ''' are always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If

                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured Cap1 is written to both "53" and "45", which keeps the two in step. Without a
    ''' capture, "53" copies whatever "45" already holds.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' Captured Cap1 overrides "53A", and its Exento and Gravado are always reset to zero.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured entry changes "53B". Otherwise its total stays as it arrived.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry changes "53C". Otherwise its total stays as it arrived.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a captured Cap1 when there is one. Otherwise, for company code "002" at month end with
    ''' TipoFactor SPA, SNA or SMB, the total is one-thousandth of "53"; for example, 1200 gives
    ''' 1.2. In every other case the total is untouched.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cTRAB As CLS_TRABAJADORc
                Dim cPER As CLS_PERIODO
                cTRAB = mTRABAJADOR
                cPER = mPERIODO
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    If cTRAB.ClaveCompania.Trim = "002" And cPER.IsMesFin And (cTRAB.TipoFactor.Trim = "SPA" Or cTRAB.TipoFactor.Trim = "SNA" Or cTRAB.TipoFactor.Trim = "SMB") Then
                        .Item("53D").Total = (.Item("53").Total * 0.001)
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured entry writes Cap1 to both "54" and "54A" only when Cap1 is nonzero, so a zero
    ''' capture leaves both unchanged. Without a capture, both copy "42", and both are zeroed when
    ''' TipoNomina is 6.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cPER As CLS_PERIODO
                cPER = mPERIODO
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If

                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    If cPER.TipoNomina = 6 Then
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
    ''' Only a captured Cap1 sets "54D"; otherwise the total passes through unchanged.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 when captured. Otherwise the amount comes from CalculaPensionAlimenticia, called
    ''' with the totals of "51", "51B" and "51C" summed as the base, plus PERC, "51A", "52" and
    ''' NOGR, with six zero arguments. "52" must therefore already be computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim BASE As Double
                Dim TRAB As CLS_TRABAJADORc
                Dim PER As CLS_PERIODO
                TRAB = mTRABAJADOR
                PER = mPERIODO
                If mCONCEPTOS("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    BASE = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' Loads the worker's basic kardex data before the pension calculation runs.
                    TRAB.LoadKardexBasico()
                    .Item("55").Total = CALCULO.CLS_CONCEPTO.CalculaPensionAlimenticia(
                                                                                    TRAB.ClaveCompania,
                                                                                    TRAB.Clave, PER.TipoNomina, PER.Clave, .Item("PERC").Total, BASE,
                                                                                    .Item("51A").Total, .Item("52").Total,
                                                                                    0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets the "56" total from the worker's credit type (TipoCredito 1 to 4) and a day count. A
    ''' captured entry overrides the formula, and Tipo_mov_infonavit 1 forces the total to zero.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim cCON As CLS_CONCEPTO
        Dim cNOM As CLS_PERIODO
        Dim cTRAB As CLS_TRABAJADORc
        Dim diascredito As Double
        Dim uma As Double
        Dim SueuldosDiarios7vsm As Double
        Dim ndias_mes As Double
        Dim valorcreditoactualizado As Double
        Dim ValorCreditoMensual As Double
        Dim aplicaParaDiasAnteriores As Integer
        Dim qrydesctoinf As DataRow()
        Dim COMPANIA As String
        Dim Porcentajecredito As Double = 0
        Dim salarioeconomico As Double
        Dim DiasMes As Integer, diasAusencia As Integer
        Dim qry As DataRow()
        Dim dr As DataRow
        Dim sql As String
        Try
            cNOM = mPERIODO
            cTRAB = mTRABAJADOR
            ' Workers in factor category "C" use a flat 30-day month, and everyone else uses the
            ' real length of the starting month. Only the TipoCredito 2 formula uses this value.
            ndias_mes = IIf(cTRAB.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(cNOM.FechaInicial.Year, cNOM.FechaInicial.Month))


            aplicaParaDiasAnteriores = 0
            ' Same extra-day rule as in d_52, except that operacion is not checked here.
            If (DateTime.DaysInMonth(cNOM.FechaInicial.Year, cNOM.FechaInicial.Month) = 31) And (Left(mPERIODO.Categoria, 1) = "Q" Or Left(mPERIODO.Categoria, 1) = "M") And mPERIODO.IsMesFin And cTRAB.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then

                aplicaParaDiasAnteriores = 1
            End If

            cCON = mCONCEPTOS("56")
            ' For a captured entry the first nonzero of Cap1, Cap2 and Cap3 wins, and 0 is used
            ' when all are zero.
            If cCON.Capturado Then


                If cCON.Cap1 <> 0 Then
                    cCON.Total = cCON.Cap1
                ElseIf cCON.Cap2 <> 0 Then
                    cCON.Total = cCON.Cap2
                ElseIf cCON.Cap3 <> 0 Then
                    cCON.Total = cCON.Cap3
                Else
                    cCON.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    ' Any credit type other than 1 to 4 leaves the "56" total untouched.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then


                        ' Proportional credits start from DiasCalculoInfonavit and subtract one
                        ' day for each absence row of type F, O, P, R or S and each incapacity row
                        ' of type I, M or T. Rows are counted from the credit start date to the
                        ' period end, with dates written as dd/MM/yyyy in the filter text.
                        If mTRABAJADOR.InfonavitProporcional Then


                            diascredito = mTRABAJADOR.DiasCalculoInfonavit
                            sql = "(cve146='" & cTRAB.Clave.Trim & "') and (fha194>='" & Format(cTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(cNOM.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            qry = gdtFALTAS.Select(sql)
                            diasAusencia = qry.Length
                            sql = "(CLAVE_TRABAJADOR='" & cTRAB.Clave.Trim & "') and (FECHA>='" & Format(cTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(cNOM.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            qry = gdtINCAPACIDADES.Select(sql)
                            diasAusencia += qry.Length
                            diascredito = diascredito - diasAusencia

                            ' Absences can outnumber the credit days, so the count is floored at
                            ' zero.
                            If diascredito <= 0 Then
                                diascredito = 0
                            End If

                        Else
                            ' Non-proportional credits count the DNOM, DVAC, DIASC, DPEND and SEPD
                            ' days, plus the extra day when that rule applies.
                            diascredito = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            diascredito = diascredito + aplicaParaDiasAnteriores
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Credit types 1 and 4 granted on or before the cutoff look up their
                            ' percentage in the discount table. Later grants use ValorCredito
                            ' directly as the percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then

                                uma = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' Expresses the integrated wage in multiples of the daily unit. It
                                ' then selects the table band whose lower bound is below that
                                ' multiple and whose upper bound is at or above it. If no band
                                ' matches, the percentage stays 0 and the total becomes 0.
                                salarioeconomico = (mTRABAJADOR.SueldoIntegrado / uma)
                                qrydesctoinf = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & salarioeconomico & " AND Rango_superior >= " & salarioeconomico)

                                If qrydesctoinf.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the matching column
                                    ' of the band. Any other value is used as the percentage
                                    ' itself.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        Porcentajecredito = qrydesctoinf(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        Porcentajecredito = qrydesctoinf(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        Porcentajecredito = qrydesctoinf(0).Item("30%")
                                    Else
                                        Porcentajecredito = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                Porcentajecredito = mTRABAJADOR.ValorCredito
                            End If

                            ' The percentage applies to the integrated wage times the credit days.
                            ' For example, 20 × (300 × 15) / 100 = 900.
                            cCON.Total = Porcentajecredito * (mTRABAJADOR.SueldoIntegrado * diascredito) / 100
                            valorcreditoactualizado = mTRABAJADOR.SueldoIntegrado
                            ValorCreditoMensual = Porcentajecredito / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then

                            ' For a fixed monthly amount, the amount is prorated per day. For
                            ' example, 3000 / 30 × 15 days = 1500.
                            cCON.Total = ((mTRABAJADOR.ValorCredito / ndias_mes) * diascredito)
                            ValorCreditoMensual = (mTRABAJADOR.ValorCredito / 30)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            ' A positive FactorSubcidio replaces the daily unit as the multiplier.
                            ' Either way, ValorCredito × 2 is spread over the period's Dias_Bim
                            ' and multiplied by the credit days. For example, 100 × 20 × 2 / 60 ×
                            ' 15 = 1000.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim FACTOR As Object
                                FACTOR = gPARAMS02.FactorSubcidio
                                cCON.Total = FACTOR * mTRABAJADOR.ValorCredito * 2 / cNOM.Dias_Bim * diascredito
                                ValorCreditoMensual = FACTOR * mTRABAJADOR.ValorCredito / 30
                            Else
                                uma = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                cCON.Total = ((uma * mTRABAJADOR.ValorCredito * 2) / cNOM.Dias_Bim) * diascredito
                                ValorCreditoMensual = uma * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If

                    End If
                Else
                    cCON.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "56B"; otherwise the total passes through unchanged.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all three
    ''' are zero, the existing "56A" total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
