' Computes payroll deduction amounts for one worker and period and writes each result into the
' Total of an entry in the concept collection, keyed by code strings such as "52", "56" or "66".
' Each method first checks the entry's Capturado flag and, when it is set, takes the captured Cap1
' (or Cap2) value instead of running its formula. Otherwise the amount is built from other
' entries' totals in the same collection, accumulations in mANUALES, worker fields, gPARAMS02
' parameters and global DataTables filtered with Select. Some methods read totals that others
' write: the pension reads "52", the housing insurance reads "56" and the savings fund reads "42",
' so those entries are expected to be set beforehand. Any exception is caught per method and shown
' in a message box, leaving totals as they stood when it failed.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the "52" deduction as the sum of five components, EG, PD, CR, IV and AC, each a rate
    ''' from the newest dbPORCIMSS row times a salary and a day count, and stores IV plus AC
    ''' separately in "52A".
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cpt As Double
            Dim pdt As Double
            Dim crpt As Double
            Dim ivt As Double
            Dim cvt As Double
            Dim cvst As Integer
            Dim ivst As Integer

            Dim conIMSS As CLS_CONCEPTO
            Dim mCONCEPTOSs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrabajadors As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOSs

                ' The base daily amount is UMA_Diario when concept "52" has AplicaUma "SI",
                ' otherwise SalarioMinimoDf; EG's threshold is three times this base, and IV and
                ' AC are capped at multiples of it.
                Dim mSalariominimo As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSalariomaximo As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DiasAcumulados As Integer

                ' Days from the month's DAUS accumulation, less the month's DINCAP, DIASM and
                ' DIAST accumulations.
                DiasAcumulados = mANUALES.Item("DAUS").AcumuladoMensual 'acumulado mensual
                DiasAcumulados = DiasAcumulados - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                Dim aumentos As Integer = 0
                If aumentos >= 7 Then
                    DiasAcumulados = DiasAcumulados - 7
                Else
                    DiasAcumulados = 0
                End If

                Dim DiasPagar As Integer
                ' Current-period DAUS total less the DINCAP, DIASM and DIAST totals; it later
                ' reduces the two day counts used for IV and AC. Example: DAUS 2 and DINCAP 1 with
                ' the others at 0 give 1.
                DiasPagar = CType(.Item("DAUS").Total, Integer) - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) 'Periodo Actual
                Dim TotalDias As Integer = DiasAcumulados + DiasPagar
                TotalDias = IIf(TotalDias < 0, 0, TotalDias)

                Dim DiasTrabajador As Integer
                Dim DiasTrabajadorEnfermo As Integer
                Dim DiasTrabajadorAccidentado As Integer

                Dim DiasTrabajadorExcedente As Integer
                Dim DiasTrabajadorEnfermoExcedente As Integer
                Dim DiasTrabajadorAccidentadoExcedente As Integer

                ' Paid days are the sum of the DVIG, DPEND, DVAC and SEPD totals, converted to
                ' Integer.
                DiasTrabajador = CType(.Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("SEPD").Total, Integer)

                Dim mEsFinDeMes As Integer = 0
                ' Adds one day in a 31-day month when the category starts with Q or M, the period
                ' closes the month, the worker's CategoriaFactor is "C" and PagoConfianza is on.
                ' For example, 15 paid days in the second half of the month become 16.
                If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTrabajadors.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    mEsFinDeMes = 1 'si el periodo es del 16 al final del mes calcular como si no checara
                End If

                conIMSS = mCONCEPTOS.Item("52")

                DiasTrabajador = DiasTrabajador + mEsFinDeMes
                ' These three counts are equal: paid days less the DINCAP, DIASM and DIAST totals,
                ' used for EG, PD and CR. Example: 16 paid days with DINCAP 2 give 14.
                DiasTrabajadorExcedente = DiasTrabajador - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasTrabajadorEnfermo = DiasTrabajador - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasTrabajadorAccidentado = DiasTrabajador - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' IV and AC also subtract DiasPagar. Example: 16 paid days, DiasPagar 1 and DINCAP
                ' 2 give 13.
                DiasTrabajadorAccidentadoExcedente = DiasTrabajador - DiasPagar - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasTrabajadorEnfermoExcedente = DiasTrabajador - DiasPagar - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' Each count is clamped at zero so no component can turn into a negative
                ' deduction.
                DiasTrabajadorExcedente = IIf(DiasTrabajadorExcedente < 0, 0, DiasTrabajadorExcedente)
                DiasTrabajadorEnfermo = IIf(DiasTrabajadorEnfermo < 0, 0, DiasTrabajadorEnfermo)
                DiasTrabajadorAccidentado = IIf(DiasTrabajadorAccidentado < 0, 0, DiasTrabajadorAccidentado)
                DiasTrabajadorAccidentadoExcedente = IIf(DiasTrabajadorAccidentadoExcedente < 0, 0, DiasTrabajadorAccidentadoExcedente)
                DiasTrabajadorEnfermoExcedente = IIf(DiasTrabajadorEnfermoExcedente < 0, 0, DiasTrabajadorEnfermoExcedente)

                ' With a captured value, Cap1 becomes the total and "52A" is not written in this
                ' branch.
                If conIMSS.Capturado = True Then
                    conIMSS.Total = conIMSS.Cap1

                Else

                    ' The exemption compares SueldoDiario with SalarioMinimoDf even when the base
                    ' is the UMA; "52A" keeps its previous value here.
                    If mTrabajadors.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("52").Total = 0

                    Else
                        Dim Vacion As Double = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365

                        Dim Pagadoextra As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / DiasTrabajador

                        Dim sueldoInt As Double = mTrabajadors.SueldoIntegrado

                        Dim r As DataRow
                        Dim rowsPorcImss As DataRow()

                        ' Takes the rate row with the latest FECHA up to the current time; if
                        ' there is none, every rate stays 0 and the total comes out as 0.
                        rowsPorcImss = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                        If rowsPorcImss.Length > 0 Then
                            r = rowsPorcImss(0)

                            ' DBNull columns count as 0. cvst and ivst are whole multipliers of
                            ' the base, and the other columns are percentages divided by 100
                            ' below.
                            cpt = IIf(IsDBNull(r("cpt")) = False, r("cpt"), 0)
                            pdt = IIf(IsDBNull(r("pdt")) = False, r("pdt"), 0)
                            crpt = IIf(IsDBNull(r("crpt")) = False, r("crpt"), 0)
                            ivt = IIf(IsDBNull(r("ivt")) = False, r("ivt"), 0)
                            cvt = IIf(IsDBNull(r("cvt")) = False, r("cvt"), 0)
                            cvst = IIf(IsDBNull(r("cvst")) = False, r("cvst"), 0)
                            ivst = IIf(IsDBNull(r("ivst")) = False, r("ivst"), 0)
                        End If

                        Dim EG As Double
                        Dim PD As Double
                        Dim CR As Double
                        Dim IV As Double
                        Dim AC As Double

                        ' EG applies only to the integrated salary above three times the base.
                        ' Example: salary 500, base 100 and cpt 1 give (500 − 300) × 0.01 = 2 per
                        ' day, so 28 over 14 days. Below the threshold the value is negative and
                        ' is reset to 0.
                        EG = ((sueldoInt - mSalariominimo * 3) * (cpt / 100)) * DiasTrabajadorExcedente
                        If EG < 0 Then
                            EG = 0
                        End If

                        ' PD and CR use the full integrated salary with no cap.
                        PD = sueldoInt * (pdt / 100) * DiasTrabajadorEnfermo
                        CR = sueldoInt * (crpt / 100) * DiasTrabajadorAccidentado

                        ' IV caps the salary at ivst times the base. Example: ivst 25, base 100
                        ' and salary 3000 use 2500 instead of 3000.
                        If mTrabajadors.SueldoIntegrado >= ivst * mSalariominimo Then
                            IV = mSalariominimo * ivst * (ivt / 100) * DiasTrabajadorAccidentadoExcedente
                        Else
                            IV = mTrabajadors.SueldoIntegrado * (ivt / 100) * DiasTrabajadorAccidentadoExcedente
                        End If

                        ' AC applies the same cap, using cvst.
                        If mTrabajadors.SueldoIntegrado >= cvst * mSalariominimo Then
                            AC = mSalariominimo * cvst * (cvt / 100) * DiasTrabajadorEnfermoExcedente
                        Else
                            AC = mTrabajadors.SueldoIntegrado * (cvt / 100) * DiasTrabajadorEnfermoExcedente
                        End If

                        If EG < 0 Then
                            EG = 0
                        End If
                        ' The "52" total includes all five components, while "52A" holds only the
                        ' IV and AC share.
                        .Item("52").Total = EG + PD + CR + IV + AC

                        .Item("52A").Total = IV + AC


                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Copies Cap1 to the total only when captured; otherwise the total is left untouched. Exento
    ''' and Gravado are always set to zero.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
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
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets "54" and mirrors the same amount into "54A". Captured values use Cap1; otherwise both
    ''' take the "42" total and pick up balances from mSALDOS.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado = True Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                ElseIf .Item("54").Capturado = True Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' A balance is copied only when mSALDOS has an entry for that code; otherwise
                    ' the existing Saldo stays.
                    If Not mSALDOS.Item("54") Is Nothing Then .Item("54").Saldo = mSALDOS.Item("54").Saldo
                    If Not mSALDOS.Item("54A") Is Nothing Then .Item("54A").Saldo = mSALDOS.Item("54A").Saldo

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured value, or delegates the "55" amount to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia with the worker, period and several current totals.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADORs As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOs As CLS_PERIODO = mPERIODO

            With mCONCEPTOSs
                If .Item("55").Capturado = True Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim Monto41 As Double

                    ' Adds the "51", "51B" and "51C" totals into a single amount for the
                    ' calculation.
                    Monto41 = .Item("51").Total + .Item("51B").Total + .Item("51C").Total

                    ' LoadKardexBasico runs on the worker before the shared calculation is called.
                    mTRABAJADORs.LoadKardexBasico()
                    ' Passes the PERC, 51A, 52 and NOGR totals plus six zero arguments, so "52"
                    ' needs to be computed before this method.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia( _
                        mTRABAJADORs.ClaveCompania, _
                        mTRABAJADORs.Clave, _
                        mPERIODOs.TipoNomina, _
                        mPERIODOs.Clave, _
                        .Item("PERC").Total, _
                        Monto41, _
                        .Item("51A").Total, _
                        .Item("52").Total, _
                        0, _
                        0, _
                        0, _
                        0, _
                        0, _
                        0, _
                        .Item("NOGR").Total _
                    )
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the "56" credit discount per credit type, using a day count that is either
    ''' proportional from absence records or taken from period day totals. At bimester end the
    ''' amount goes through CLS_CALCULO.CalculaAjusteInfonavit.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim conINF As CLS_CONCEPTO
            Dim mPERIODOs As CLS_PERIODO = mPERIODO
            Dim mTRABAJADORs As CLS_TRABAJADORc = mTRABAJADOR
            Dim NDFins As Double
            Dim SMDF As Double
            Dim NvecesSMDF As Double
            Dim I As Double
            Dim Descuento As Double = 0
            Dim DiasMes As Double = Date.DaysInMonth(mPERIODOs.FechaInicial.Year, mPERIODOs.FechaInicial.Month)
            Dim xFaltaInfonavit As String
            Dim rowsFaltaInfonavit As DataRow()
            Dim cFaltasInfonavit As Integer
            Dim DiasEnteros As Integer

            Dim mEsFinDeMes As Integer = 0
            ' Applies the same extra-day rule as the "52" method: one more day in a 31-day month
            ' for Q or M periods closing the month, CategoriaFactor "C" and PagoConfianza.
            If DiasMes = 31 And (Mid(mPERIODOs.Categoria, 1, 1) = "Q" Or Mid(mPERIODOs.Categoria, 1, 1) = "M") And mPERIODOs.IsMesFin And mTRABAJADORs.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                mEsFinDeMes = 1 'si el periodo es del 16 al final del mes calcular como si no checara
            End If

            ' DiasEnteros is 7 for categories starting with S and the period's Dias for Q or M; it
            ' divides the fixed-amount credit types into a daily rate.
            If Mid(mPERIODOs.Categoria, 1, 1) = "S" Then
                DiasEnteros = 7
            ElseIf Mid(mPERIODOs.Categoria, 1, 1) = "Q" Or Mid(mPERIODOs.Categoria, 1, 1) = "M" Then
                DiasEnteros = mPERIODOs.Dias
            End If


            With mCONCEPTOS
                conINF = .Item("56")
            End With

            ' A captured value ends the method immediately, so the bimester adjustment is skipped
            ' too.
            If conINF.Capturado Then
                conINF.Total = conINF.Cap1
                Exit Function
            End If

            ' Tipo_mov_infonavit 1 forces a zero discount.
            If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                conINF.Total = 0
            Else

                ' Only TipoCredito 1 to 4 are handled; any other value leaves the total unchanged.
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                    ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day for
                    ' each absence row (tipo F, O, P, R, S) and each incapacity row (I, M, T)
                    ' dated from the credit start to the period end, with a floor at zero.
                    If mTRABAJADOR.InfonavitProporcional = True Then
                        NDFins = mTRABAJADOR.DiasCalculoInfonavit
                        xFaltaInfonavit = "(cve146='" & mTRABAJADORs.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADORs.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        rowsFaltaInfonavit = gdtFALTAS.Select(xFaltaInfonavit)
                        cFaltasInfonavit = rowsFaltaInfonavit.Length

                        xFaltaInfonavit = "(CLAVE_TRABAJADOR='" & mTRABAJADORs.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADORs.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        rowsFaltaInfonavit = gdtINCAPACIDADES.Select(xFaltaInfonavit)
                        cFaltasInfonavit = cFaltasInfonavit + rowsFaltaInfonavit.Length
                        NDFins -= cFaltasInfonavit
                        If NDFins <= 0 Then
                            NDFins = 0
                        End If
                    Else

                        'Calcula totod los dias incluyendo el septimo en las quincenales
                        NDFins = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total

                        ' The month-end extra day is added only in the non-proportional day count.
                        NDFins = NDFins + mEsFinDeMes

                    End If

                    ' Types 1 and 4 charge a percentage of the integrated salary over the counted
                    ' days.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Credits granted on or before the fixed date find the percentage in a
                        ' table by salary multiple; later credits use ValorCredito directly as the
                        ' percentage.
                        If (mTRABAJADORs.FechaOtorgamiento <= CDate("30/1/1998")) Then
                            SMDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The salary is expressed as a multiple of the base. Example: salary
                            ' 250 over base 100 gives 2.5.
                            NvecesSMDF = mTRABAJADORs.SueldoIntegrado / SMDF
                            Dim rowDescuento As DataRow()
                            ' The lower bound is exclusive and the upper bound inclusive, so 2.5
                            ' matches a row from 2 to 3, and exactly 3 also belongs to that row.
                            rowDescuento = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & NvecesSMDF & " AND Rango_superior >= " & NvecesSMDF)

                            If rowDescuento.Length > 0 Then
                                ' ValorCredito 20, 25 or 30 selects the matching table column, and
                                ' any other value is used as the percentage itself. If no row
                                ' matches, Descuento stays 0.
                                If mTRABAJADORs.ValorCredito = 20 Then

                                    Descuento = rowDescuento(0)("20%")

                                ElseIf mTRABAJADORs.ValorCredito = 25 Then

                                    Descuento = rowDescuento(0)("25%")

                                ElseIf mTRABAJADORs.ValorCredito = 30 Then

                                    Descuento = rowDescuento(0)("30%")

                                Else
                                    Descuento = mTRABAJADOR.ValorCredito
                                End If
                            End If

                        Else
                            Descuento = mTRABAJADOR.ValorCredito
                        End If

                        ' Example: Descuento 20, salary 250 and 14 days give 20 × 3500 / 100 =
                        ' 700.
                        conINF.Total = (Descuento * (mTRABAJADOR.SueldoIntegrado * NDFins)) / 100

                        I = (Descuento * (mTRABAJADOR.SueldoIntegrado * NDFins)) / (100 * 30)
                    End If

                    If mTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 spreads a fixed amount over the month's periods and then over the
                        ' period's days. Example: 1500 / 2 / 15 × 15 days = 750.
                        conINF.Total = (mTRABAJADOR.ValorCredito / mPERIODOs.SecuenciasMes / DiasEnteros) * NDFins
                        I = mTRABAJADOR.ValorCredito / 30
                    End If

                    If mTRABAJADOR.TipoCredito = 3 Then
                        SMDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Type 3 works like type 2, but the fixed amount is ValorCredito times the
                        ' base. Example: base 100 and ValorCredito 30 give 3000 / 2 / 15 × 15 =
                        ' 1500.
                        conINF.Total = (SMDF * mTRABAJADOR.ValorCredito / mPERIODOs.SecuenciasMes / DiasEnteros) * NDFins

                        I = (SMDF * mTRABAJADOR.ValorCredito) / 30
                    End If

                    If mPERIODOs.IsBimestreFin Then
                        ' At bimester end the computed total, the annual accumulations and the
                        ' AplicaUma flag go to the adjustment, and its result replaces the total.
                        conINF.Total = CLS_CALCULO.CalculaAjusteInfonavit(mTRABAJADOR, mPERIODO, mANUALES, conINF.Total, mCONCEPTOS.Item("56").AplicaUma)
                    End If

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes "56A" only from a captured Cap1; otherwise the total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("56A").Capturado Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes "57A" only from a captured Cap1; otherwise the total is left as it was.
    ''' </summary>
    Public Function d_57A_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("57A").Capturado Then
                    .Item("57A").Total = .Item("57A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the captured Cap1, or charges a share of the daily salary for each day counted as
    ''' worked.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORs As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOSs
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' Counted days are DVIG plus SEPD less DAUS, and CuotaSindicalPorcentaje is
                    ' applied as a plain factor. Example: (15 + 0 − 1) × 200 × 0.01 = 28.
                    .Item("58").Total = (.Item("DVIG").Total + .Item("SEPD").Total - .Item("DAUS").Total) * mTRABAJADORs.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The total is reset first, so an entry that is not captured always ends at zero.
                .Item("59").Total = 0
                If .Item("59").Capturado = True Then
                    ' A nonzero Cap1 amount takes priority; otherwise Cap2 is a count priced at
                    ' gPARAMS02.Alimentos. Example: 10 × 30 = 300.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORs As CLS_TRABAJADORc = mTRABAJADOR

            ' The total is reset and then set from Cap1 or from a flat parameter, chosen by
            ' CategoriaFactor: "S" selects SeguroVidaSindicato, and any other value selects
            ' SeguroVidaConfianza.
            With mCONCEPTOSs
                .Item("60A").Total = 0
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADORs.CategoriaFactor = "S" Then
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        .Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORs As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSs As CLS_COLLECTION_CONCEPTOS
            mCONCEPTOSs = mCONCEPTOS

            With mCONCEPTOSs
                ' Cap1 is a number of days charged at SueldoDiario, and Cap2 is a direct amount.
                ' Example: Cap1 3 with salary 200 gives 600. An entry that is not captured keeps
                ' its previous total.
                If .Item("61").Capturado = True Then
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = (mTRABAJADORs.SueldoDiario) * .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    Else
                        .Item("61").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes "63" only from a captured Cap1; otherwise the total is left as it was.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Writes "65" only from a captured Cap1; otherwise the total is left as it was.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the housing insurance policy only while "56" has a nonzero total, so it expects the
    ''' credit discount to be computed first.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPERIODOs As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOSs As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALESs As CLS_COLLECTION_CONCEPTOS = mANUALES

            With mCONCEPTOSs
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        .Item("66").Total = .Item("66").Cap1
                    ElseIf mANUALESs.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        ' The final period of the bimester charges the remainder, and the other
                        ' periods charge an equal share. Example: a policy of 30 over 4 periods
                        ' charges 7.5 each, and with 22.5 accumulated the last period charges 7.5.
                        If mPERIODOs.IsBimestreFin = True Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALESs.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODOs.PeriodosBimestre
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

End Class
