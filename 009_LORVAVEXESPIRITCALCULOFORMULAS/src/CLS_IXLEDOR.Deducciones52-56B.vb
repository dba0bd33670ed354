' Calculates the payroll deduction concepts 52 through 56 for one worker and one period. Each
' method writes its results into the concept objects reached through mCONCEPTOS. A captured
' concept takes its manual value, either Cap1 alone or the first non-zero of Cap1, Cap2 and Cap3;
' otherwise its Total is derived from other concepts' totals, worker fields, gPARAMS02 and global
' DataTables. Several methods read totals that other methods here write, so the call order
' matters: 52A after 52, 53D after 53, and 55 after 52. Every method catches its own exception,
' shows it in a MessageBox and has no Return, so callers get Nothing.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.BaseDatos

Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO

#Region "Conceptos"

    ''' <summary>
    ''' Computes concept 52 as the sum of five rate-based terms and stores two of those terms in
    ''' 52A. Day counts come from the DVIG, DPEND, DAUS, DINCAP, DIASM and DIAST totals, and the
    ''' rates come from dbPORCIMSS. A captured 52 skips the formula, and the formula is also skipped
    ''' when SueldoDiario is below the threshold.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal operacion As String)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim c52 As CLS_CONCEPTO
        Dim SDI As Double
        Dim sdm As Double
        Dim dm As Double
        Dim PctCesantia As Double
        Dim PctCesantiaPatron As Double
        Dim pctIMSS As Double
        Dim pctIMSSPatron As Double
        Dim cvst As Integer
        Dim ivst As Integer
        Dim IMSS As Double
        Dim cesantia As Double
        Dim cesantiaPat As Double
        Dim cvacitas As Double
        Dim larow As DataRow
        Dim drs() As DataRow
        Dim importeIMSS As Double
        Dim importeCENTIA As Double
        Dim dias As Double
        Dim faltas_descanso As Integer
        Dim faltas As Integer

        Try
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            ' manuales is not declared in this method, so the assignment sets state that outlives
            ' this call, and the reads below go through it.
            manuales = mANUALES
            ' dm is the daily base multiplied into the caps and the excess term. A concept 52 with
            ' AplicaUma "SI" uses gPARAMS02.UMA_Diario; any other value uses SalarioMinimoDf.
            dm = IIf(conceptos.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SDI = IIf(conceptos.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' dias is the calendar length of the month holding FechaInicial, for example 31 for a
            ' period starting in a 31-day month. Only the 31 case matters below, where it enables
            ' the bandera666 extra day.
            dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Monthly accumulated DAUS from the annual collection, minus the monthly incapacity
            ' and DIASM/DIAST days.
            faltas = manuales.Item("DAUS").AcumuladoMensual  'solo faltas aut.
            faltas -= (manuales.Item("DINCAP").AcumuladoMensual + manuales.Item("DIASM").AcumuladoMensual + manuales.Item("DIAST").AcumuladoMensual)
            If faltas_descanso >= 7 Then
                faltas -= 7 'se descuentan 7 Faltas, si son dos semanas completas de faltas
            Else
                faltas = 0  'Afecta a SMG, si no completa dos semanas de faltas
            End If

            ' Net DAUS for the current period. For example, DAUS 4 with DINCAP 1 and no
            ' DIASM/DIAST gives 3.
            Dim faltas_descansoActual As Integer = conceptos.Item("DAUS").Total

            faltas_descansoActual -= (conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total)


            Dim faltasbandera As Integer
            ' Combines the month-level count with the current period's net count, then floors the
            ' result at zero.
            faltasbandera = faltas + faltas_descansoActual


            faltasbandera = IIf(faltasbandera < 0, 0, faltasbandera) 'antes 07/01/2020


            Dim diasGrav As Integer

            ' Base taxable days for the period before any deduction. For example, DVIG 15 plus
            ' DPEND 0 gives 15.
            diasGrav = conceptos.Item("DVIG").Total + conceptos.Item("DPEND").Total

            Dim bandera666 As Integer

            bandera666 = 0

            ' bandera666 becomes 1 only when all of these hold: a 31-day month, a category
            ' starting with Q or M, a month-end period, CategoriaFactor "C", PagoConfianza set,
            ' and operacion "N". Any other combination leaves 0.
            If dias = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                If operacion = "N" Then
                    bandera666 = 1
                End If
            End If

            c52 = mCONCEPTOS("52")

            ' Adds the possible extra day, so 15 base days become 16 when bandera666 is 1.
            diasGrav += bandera666

            Dim diasGravImp37 As Integer
            Dim diasGravImp8594 As Integer
            Dim diasGravImp8495 As Integer

            ' The three day counts are computed the same way, diasGrav minus DINCAP, DIASM and
            ' DIAST. For example, 16 − (2 + 0 + 1) = 13. Each count feeds a different term below.
            diasGravImp37 = diasGrav _
                          - (conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total)

            diasGravImp8594 = diasGrav _
                          - (conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total)

            diasGravImp8495 = diasGrav _
                          - (conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total)

            Dim diasGravImp37Faltas As Integer
            ' Because faltas_descansoActual already had the incapacity totals taken out,
            ' subtracting them again cancels them, and the result equals diasGrav minus the DAUS
            ' total. For example, 16 − 3 − 1 = 12 = 16 − 4.
            diasGravImp37Faltas = diasGrav _
                        - faltas_descansoActual - (conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total)


            Dim diasGrav37Faltas As Integer
            diasGrav37Faltas = diasGrav _
                        - faltas_descansoActual - (conceptos.Item("DINCAP").Total + conceptos.Item("DIASM").Total + conceptos.Item("DIAST").Total)


            ' Clamps every day count at zero, so a period where deductions exceed diasGrav yields
            ' zero-valued terms rather than negative amounts.
            diasGravImp37 = IIf(diasGravImp37 < 0, 0, diasGravImp37)
            diasGravImp8594 = IIf(diasGravImp8594 < 0, 0, diasGravImp8594)
            diasGravImp8495 = IIf(diasGravImp8495 < 0, 0, diasGravImp8495)

            diasGravImp37Faltas = IIf(diasGravImp37Faltas < 0, 0, diasGravImp37Faltas)
            diasGrav37Faltas = IIf(diasGrav37Faltas < 0, 0, diasGrav37Faltas)

            ' A captured 52 uses the first non-zero of Cap1, Cap2 and Cap3, in that order, or 0 if
            ' all are zero. Only the Cap1 branch also adds the value to DNOM's total. This path
            ' does not touch 52A.
            If c52.Capturado = True Then
                If c52.Cap1 <> 0 Then
                    c52.Total = c52.Cap1
                    mCONCEPTOS("DNOM").Total += c52.Cap1
                ElseIf c52.Cap2 <> 0 Then
                    c52.Total = c52.Cap2
                ElseIf c52.Cap3 <> 0 Then
                    c52.Total = c52.Cap3
                Else
                    c52.Total = 0
                End If
            Else
                ' Workers whose SueldoDiario is below 1.0452 times SalarioMinimoDf get a 52 total
                ' of zero, and 52A is not written. For example, a minimum of 200 puts the
                ' threshold at 209.04.
                If trabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    conceptos.Item("52").Total = 0
                Else
                    Dim AguinaldoMensual As Double
                    Dim PrimaVacacionalMensual As Double
                    ' Both figures divide accumulated amounts by a day base. AguinaldoMensual uses
                    ' DVAC times concept 21 plus concept 30, over 365. PrimaVacacionalMensual uses
                    ' concepts 10, 19, 18, 17 and 45, over diasGrav.
                    AguinaldoMensual = ((conceptos.Item("DVAC").Total * conceptos.Item("21").Total) + conceptos.Item("30").Total) / 365
                    PrimaVacacionalMensual = (conceptos.Item("10").Total + conceptos.Item("19").Total + conceptos.Item("18").Total + conceptos.Item("17").Total + conceptos.Item("45").Total) / diasGrav

                    ' sdm is the worker's SueldoIntegrado and is the daily base for the three
                    ' uncapped terms.
                    sdm = trabajador.SueldoIntegrado

                    ' The rates come from the newest dbPORCIMSS row dated on or before the period's
                    ' end.
                    drs = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    ' With no matching row, every rate and both cap multipliers stay 0, so each
                    ' term below evaluates to 0 and concept 52 ends at zero.
                    If drs.Length > 0 Then
                        larow = drs(0)
                        ' A DBNull column yields 0 for that rate. The mapping is cpt, pdt, crpt,
                        ' ivt and cvt to the five percentages, and cvst and ivst to the cap
                        ' multipliers.
                        PctCesantia = IIf(Not IsDBNull(larow("cpt")), larow("cpt"), 0)
                        PctCesantiaPatron = IIf(Not IsDBNull(larow("pdt")), larow("pdt"), 0)
                        cesantiaPat = IIf(Not IsDBNull(larow("crpt")), larow("crpt"), 0)
                        pctIMSS = IIf(Not IsDBNull(larow("ivt")), larow("ivt"), 0)
                        pctIMSSPatron = IIf(Not IsDBNull(larow("cvt")), larow("cvt"), 0)
                        cvst = IIf(Not IsDBNull(larow("cvst")), larow("cvst"), 0)
                        ivst = IIf(Not IsDBNull(larow("ivst")), larow("ivst"), 0)
                    End If

                    ' Applies cpt only to the part of sdm above three times dm. For example, sdm
                    ' 500 and dm 100 leave 200; at 1.1% that is 2.2 per day, and over 13 days it
                    ' is 28.6. A salary at or below three times dm gives zero after the floor.
                    importeIMSS = ((sdm - (dm * 3)) * (PctCesantia / 100)) * diasGravImp37
                    If importeIMSS < 0 Then importeIMSS = 0

                    ' pdt applies to the full sdm over diasGravImp8594 days. For example, 500 × 1%
                    ' × 13 = 65.
                    importeCENTIA = (sdm * (PctCesantiaPatron / 100)) * diasGravImp8594

                    ' crpt, held in cesantiaPat, applies to the full sdm over diasGravImp8495
                    ' days.
                    cesantia = (sdm * (cesantiaPat / 100)) * diasGravImp8495
                    ' The ivt term caps its base at ivst × dm. For example, with ivst 25 and dm
                    ' 100 the cap is 2500, so a SueldoIntegrado of 3000 is charged on 2500. The
                    ' term multiplies by the DAUS-reduced day count.
                    If trabajador.SueldoIntegrado >= ivst * dm Then
                        cvacitas = (dm * ivst * (pctIMSS / 100)) * diasGravImp37Faltas
                    Else
                        cvacitas = (trabajador.SueldoIntegrado * (pctIMSS / 100)) * diasGravImp37Faltas
                    End If
                    ' The cvt term uses the same cap rule with cvst as the multiplier. It also
                    ' multiplies by the DAUS-reduced day count.
                    If trabajador.SueldoIntegrado >= cvst * dm Then
                        IMSS = (dm * cvst * (pctIMSSPatron / 100)) * diasGrav37Faltas
                    Else
                        IMSS = (trabajador.SueldoIntegrado * (pctIMSSPatron / 100)) * diasGrav37Faltas
                    End If
                    If importeIMSS < 0 Then importeIMSS = 0
                    ' Concept 52 is the sum of all five terms.
                    conceptos.Item("52").Total = importeIMSS + importeCENTIA + cesantia + cvacitas + IMSS

                    ' 52A receives only the two capped, DAUS-reduced terms, so it is a subset of
                    ' 52 whenever this formula path runs.
                    conceptos.Item("52A").Total = cvacitas + IMSS

                End If
            End If

        Catch ex As Exception
            ' On any exception the totals keep whatever values were written before the failure,
            ' and the message is shown to the user.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Keeps a captured 52A at its Cap1 value and zeroes Exento and Gravado. When 52A is not
        ' captured, its Total stays as d_52_Imss left it. If d_52_Imss ran after this method, its
        ' formula path would overwrite a captured 52A, so this method must run after it.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            With conceptos
                If .Item("52A").Capturado = True Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    'Cuota IMSS por Devolver
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same pattern as 52A, applied to 52D: a captured Cap1 becomes the total, otherwise the
        ' total is left as it is, and Exento and Gravado are zeroed either way.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            With conceptos
                If .Item("52D").Capturado = True Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function


    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Ties concepts 53 and 45 together. A captured 53 writes its Cap1 into both, so 45 follows
        ' the capture. Otherwise 53 copies 45's current total, which makes the result depend on 45
        ' being computed first.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            If conceptos.Item("53").Capturado = True Then
                conceptos.Item("53").Total = conceptos.Item("53").Cap1
                conceptos.Item("45").Total = conceptos.Item("53").Cap1
            Else
                conceptos.Item("53").Total = conceptos.Item("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 53A takes Cap1; otherwise its Total is untouched. Exento and Gravado are
        ' zeroed in both cases.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            With conceptos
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

    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured 53B is changed, to Cap1. Otherwise the existing total stays.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            If conceptos.Item("53B").Capturado = True Then
                conceptos.Item("53B").Total = conceptos.Item("53B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured 53C is changed, to Cap1. Otherwise the existing total stays.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            If conceptos.Item("53C").Capturado = True Then
                conceptos.Item("53C").Total = conceptos.Item("53C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When 53D is not captured, it is set only for ClaveCompania "002" at month-end with
        ' TipoFactor SPA, SNA or SMB. It is then 0.001 of concept 53's total; for example, 1500
        ' gives 1.5. In every other case the previous 53D total stays. d_53_VALES_DESPENSA_ must
        ' run first for 53 to be current.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim trabajador As CLS_TRABAJADORc
        Dim periodo As CLS_PERIODO

        Try
            conceptos = mCONCEPTOS
            trabajador = mTRABAJADOR
            periodo = mPERIODO
            If conceptos.Item("53D").Capturado = True Then
                conceptos.Item("53D").Total = conceptos.Item("53D").Cap1
            Else
                If trabajador.ClaveCompania.Trim = "002" And periodo.IsMesFin And _
                   (trabajador.TipoFactor.Trim = "SPA" Or trabajador.TipoFactor.Trim = "SNA" Or trabajador.TipoFactor.Trim = "SMB") Then
                    conceptos.Item("53D").Total = conceptos.Item("53").Total * 0.001
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Concept 54 and 54A move together. A captured 54 with a non-zero Cap1 sets both to Cap1,
        ' while a captured 54 with a zero Cap1 leaves both unchanged. Otherwise both copy concept
        ' 42's total, except when TipoNomina is 6, where both become zero.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO

        Try
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            If conceptos.Item("54").Capturado = True Then
                If conceptos.Item("54").Cap1 <> 0 Then
                    conceptos.Item("54").Total = conceptos.Item("54").Cap1
                    conceptos.Item("54A").Total = conceptos.Item("54").Cap1
                End If
            Else
                conceptos.Item("54").Total = conceptos.Item("42").Total
                conceptos.Item("54A").Total = conceptos.Item("42").Total
                If periodo.TipoNomina = 6 Then
                    conceptos.Item("54").Total = 0
                    conceptos.Item("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured 54D is changed, to Cap1. Otherwise the existing total stays.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            If conceptos.Item("54D").Capturado = True Then
                conceptos.Item("54D").Total = conceptos.Item("54D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When 55 is not captured, CLS_CONCEPTO.CalculaPensionAlimenticia derives it. The inputs
        ' are the PERC total, the sum of 51, 51B and 51C, the 51A and 52 totals, six zero
        ' arguments and the NOGR total. Concept 52 must already be computed for this period for
        ' its amount to be included.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc
        Dim base As Double
        Try
            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            periodo = mPERIODO
            If conceptos.Item("55").Capturado = True Then
                conceptos.Item("55").Total = conceptos.Item("55").Cap1
            Else

                base = conceptos.Item("51").Total + conceptos.Item("51B").Total + conceptos.Item("51C").Total

                ' LoadKardexBasico is called on the worker before the calculation, which receives
                ' the company and worker keys.
                trabajador.LoadKardexBasico()
                conceptos.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(trabajador.ClaveCompania, trabajador.Clave, _
                                                                                    periodo.TipoNomina, periodo.Clave, _
                                                                                    conceptos.Item("PERC").Total, base, conceptos.Item("51A").Total, conceptos.Item("52").Total, _
                                                                                    0, 0, 0, 0, 0, 0, conceptos.Item("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Computes concept 56 from the worker's credit type. A captured value uses the first
        ' non-zero Cap field, and a suspended movement gives zero. The four listed credit types
        ' use a per-day amount multiplied by a day count. Any other credit type leaves the
        ' previous Total unchanged.
        Dim periodo As CLS_PERIODO
        Dim trabajador As CLS_TRABAJADORc
        Dim dias As Double
        Dim importe As Double
        Dim salMinimo As Double
        Dim sbc_umas As Double
        Dim rs() As DataRow
        Dim PctInfonavit As Double = 0
        Dim concepto As CLS_CONCEPTO
        Dim diasMes As Integer
        Dim bandera666 As Integer


        Try

            periodo = mPERIODO
            trabajador = mTRABAJADOR

            ' diasMes is 30 for CategoriaFactor "C" and the real month length otherwise. Only
            ' CuotaFija divides by it.
            diasMes = IIf(trabajador.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(periodo.FechaInicial.Year, periodo.FechaInicial.Month))

            bandera666 = 0
            ' Same extra-day rule as in d_52_Imss, but without the operacion check, so it can
            ' apply to any operation.
            If diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                bandera666 = 1
            End If

            concepto = mCONCEPTOS("56")

            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                ElseIf concepto.Cap2 <> 0 Then
                    concepto.Total = concepto.Cap2
                ElseIf concepto.Cap3 <> 0 Then
                    concepto.Total = concepto.Cap3
                Else
                    concepto.Total = 0
                End If
            Else
                If Not mTRABAJADOR.Tipo_mov_infonavit = TipoMovInfonavit.Suspendido Then

                    If mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.Monto_Fijo_Cuota Or mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.CuotaFija Or mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.PorcentajeDescuento Or mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.VSM Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' In proportional mode, the day count starts from
                            ' DiasCalculoInfonavit. It is then reduced by one for every gdtFALTAS
                            ' row of type F, O, P, R or S and every gdtINCAPACIDADES row of type
                            ' I, M or T. Both ranges run from FechaIniciaCredito to the period's
                            ' FechaFinal. Each matching row counts as one day, whatever it
                            ' contains.
                            dias = mTRABAJADOR.DiasCalculoInfonavit
                            Dim query As String = "(cve146='" & trabajador.Clave.Trim & "') and (fha194>='" & Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            Dim rsn() As DataRow = gdtFALTAS.Select(query)
                            Dim drInt As Integer = rsn.Length

                            query = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim & "') and (FECHA>='" & Format(trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            rsn = gdtINCAPACIDADES.Select(query)
                            drInt += rsn.Length

                            dias -= drInt
                            ' Clamps the count at zero, so a worker with more absence rows than
                            ' days ends with a zero total for the proportional types.
                            If dias <= 0 Then
                                dias = 0
                            End If
                        Else
                            ' Outside proportional mode the day count is the sum of DNOM, DVAC,
                            ' DIASC, DPEND and SEPD totals plus the bandera666 extra day.
                            dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            dias += bandera666
                        End If
                        If mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.Monto_Fijo_Cuota Or mTRABAJADOR.TipoCredito = TipoCreditoInfonavit.PorcentajeDescuento Then

                            ' Credits granted on or before the fixed cutoff date in this condition
                            ' take their percentage from gdtDESCUENTOsINFONAVIT. Later credits use
                            ' ValorCredito directly as the percentage.
                            If trabajador.FechaOtorgamiento <= CDate("30/1/1998") Then

                                salMinimo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' sbc_umas expresses SueldoIntegrado as a multiple of the daily
                                ' base. For example, 400 / 100 = 4, which selects the row whose
                                ' range satisfies Rango_inferior < 4 ≤ Rango_superior.
                                sbc_umas = trabajador.SueldoIntegrado / salMinimo

                                rs = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sbc_umas & " AND Rango_superior >= " & sbc_umas)
                                ' ValorCredito 20, 25 or 30 selects the matching table column. Any
                                ' other value is used as the percentage itself. If no range row
                                ' matches, PctInfonavit stays 0 and the total becomes zero.
                                If rs.Length > 0 Then
                                    If trabajador.ValorCredito = 20.0 Then
                                        PctInfonavit = rs(0)("20%")
                                    ElseIf trabajador.ValorCredito = 25.0 Then
                                        PctInfonavit = rs(0)("25%")
                                    ElseIf trabajador.ValorCredito = 30.0 Then
                                        PctInfonavit = rs(0)("30%")
                                    Else
                                        PctInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PctInfonavit = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage applied to SueldoIntegrado times days. For example, 20 ×
                            ' (400 × 15) / 100 = 1200.
                            concepto.Total = (PctInfonavit * (mTRABAJADOR.SueldoIntegrado * dias)) / 100


                            importe = (trabajador.SueldoIntegrado * (PctInfonavit / 100))

                        ElseIf trabajador.TipoCredito = TipoCreditoInfonavit.CuotaFija Then

                            ' A fixed amount is spread over diasMes and multiplied by the counted
                            ' days. For example, 3000 / 30 × 15 = 1500.
                            concepto.Total = (trabajador.ValorCredito / diasMes) * dias
                            importe = (trabajador.ValorCredito / 30.0)

                        ElseIf trabajador.TipoCredito = TipoCreditoInfonavit.VSM Then

                            ' VSM multiplies ValorCredito by a daily factor, doubles it and
                            ' divides by the period's Dias_Bim to get a per-day amount. A positive
                            ' FactorSubcidio supplies the factor; otherwise the UMA or minimum
                            ' salary is used. For example, 100 × 10 × 2 / 61 × 15 ≈ 491.80.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim fact As Double
                                fact = gPARAMS02.FactorSubcidio
                                concepto.Total = ((fact * trabajador.ValorCredito) * 2 / periodo.Dias_Bim) * dias
                                importe = ((fact * trabajador.ValorCredito) / 30.0)
                            Else
                                salMinimo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                concepto.Total = (salMinimo * trabajador.ValorCredito) * 2 / periodo.Dias_Bim * dias
                                importe = ((salMinimo * trabajador.ValorCredito) / 30)
                            End If

                        End If
                    End If

                Else
                    concepto.Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured 56B is changed, to Cap1. Otherwise the existing total stays.
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            If conceptos.Item("56B").Capturado = True Then
                conceptos.Item("56B").Total = conceptos.Item("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Try
            conceptos = mCONCEPTOS
            ' Unlike the other concepts, 56A does not check Capturado. The first non-zero of Cap1,
            ' Cap2 and Cap3 becomes the total, and if all three are zero the previous total is
            ' kept.
            If conceptos.Item("56A").Cap1 <> 0 Then
                conceptos.Item("56A").Total = conceptos.Item("56A").Cap1
            ElseIf conceptos.Item("56A").Cap2 <> 0 Then
                conceptos.Item("56A").Total = conceptos.Item("56A").Cap2
            ElseIf conceptos.Item("56A").Cap3 <> 0 Then
                conceptos.Item("56A").Total = conceptos.Item("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function


#End Region


End Class
