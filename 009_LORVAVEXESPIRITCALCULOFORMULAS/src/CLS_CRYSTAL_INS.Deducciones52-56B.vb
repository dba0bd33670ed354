' Computes payroll deduction concepts for one worker and period by reading and writing entries of
' a shared concept collection keyed by code strings such as "52", "53" and "56". Most methods
' follow one pattern: when an entry is flagged as captured, its Total comes from the captured
' amount (Cap1, or the first non-zero of Cap1, Cap2, Cap3); otherwise it is derived from other
' entries' Totals, the worker, the period, or global tables and parameters. Several methods read
' Totals written elsewhere ("45", "42", "52", "53", "PERC"), so their call order matters. Results
' are written into the collection rather than returned, and every method catches any exception and
' shows its message prefixed with the method name.
Imports LORVAVEX.ESPIRIT.CALCULO.TABLAS
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds concept "52" from five contribution parts ("Enfermedad General", "Prestaciones en
    ''' Dinero", the crpt part, "Invalidez y Vida", "Cesantía y Vejez"). Each part is a rate from
    ''' the newest dbPORCIMSS row, applied to the worker's integrated salary and multiplied by a day
    ''' count derived from concept Totals. It also writes "52A" as the sum of the last two parts.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   mSALDOS As CLS_SALDOS_COLLECTION, _
                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, operacion As String)
        Try
            With mCONCEPTOS
                Dim base_cesv, dtumaD, uma_dif As Double
                ' uma_dif is UMA_Diario when concept "52" has AplicaUma = "SI", otherwise
                ' SalarioMinimoDf. It is the unit that sets the three-unit floor and the ivst/cvst
                ' salary caps below.
                uma_dif = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dtumaD = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Days in the month of the period's start date, used only to detect a 31-day month
                ' for the extra day below.
                Dim diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim faltas, dias As Integer
                ' The monthly DAUS accumulation from the annual collection, less the
                ' incapacity-type day accumulations (DINCAP, DIASM, DIAST).
                faltas = mANUALES.Item("DAUS").AcumuladoMensual
                faltas = faltas - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
                If (dias >= 7) Then
                    faltas = faltas - 7
                Else
                    faltas = 0
                End If
                Dim dfalt, dtrab, valor As Integer
                ' dfalt is this period's DAUS total less the DINCAP, DIASM and DIAST totals. It is
                ' subtracted from the day base of the two capped parts (seppd, patron).
                dfalt = .Item("DAUS").Total
                dfalt = dfalt - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                dtrab = faltas + dfalt
                dtrab = IIf(dtrab < 0, 0, dtrab)

                Dim extra, vig, pend, seppd, retro, fac, patron As Integer
                Dim antigos_patron As Integer

                ' vig, the base day count, is DVIG plus DPEND for the period.
                vig = (.Item("DVIG").Total + .Item("DPEND").Total)
                valor = 0
                fac = 0
                ' Adds one day when the month has 31 days, the period category starts with "Q" or
                ' "M", the period closes the month, the worker's factor category is "C",
                ' PagoConfianza is set and operacion is "N". Example: a month-end quincena in a
                ' 31-day month with DVIG 15 and DPEND 0 gives vig 16.
                If (diasMes = 31) And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                    And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" _
                    And gPARAMS02.PagoConfianza And operacion = "N" Then
                    valor = 1
                End If

                Dim cs As CLS_CONCEPTO = mCONCEPTOS.Item("52")
                vig = vig + valor

                ' extra, pend and retro are vig less the incapacity-type day totals; seppd and
                ' patron also subtract dfalt. Example: vig 16, DINCAP 2, DIASM and DIAST 0, dfalt
                ' 1 gives 14, 14, 14, 13, 13.
                extra = vig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                pend = vig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                retro = vig - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                seppd = vig - dfalt - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                patron = vig - dfalt - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' Clamps every day count at zero, so a period with more incapacity or absence days
                ' than base days yields zero, not a negative amount.
                extra = IIf(extra < 0, 0, extra)
                pend = IIf(pend < 0, 0, pend)
                retro = IIf(retro < 0, 0, retro)
                seppd = IIf(seppd < 0, 0, seppd)
                patron = IIf(patron < 0, 0, patron)

                ' For a captured concept, Total is the first non-zero of Cap1, Cap2, Cap3, else 0.
                ' Only a Cap1 amount is also added to DNOM's Total, and "52A" is not touched on
                ' this path.
                If cs.Capturado = True Then
                    If cs.Cap1 <> 0 Then
                        cs.Total = cs.Cap1

                        Dim c As CLS_CONCEPTO = mCONCEPTOS.Item("DNOM")
                        c.Total += cs.Cap1
                    Else
                        If cs.Cap2 <> 0 Then
                            cs.Total = cs.Cap2
                        Else
                            If cs.Cap3 <> 0 Then
                                cs.Total = cs.Cap3
                            Else
                                cs.Total = 0
                            End If
                        End If
                    End If
                Else

                    ' Below SalarioMinimoDf × 1.0452 of daily salary, "52" is set to zero and
                    ' "52A" keeps whatever it already held.
                    If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        .Item("52").Total = 0

                    Else
                        'Importes Aguinaldo, Prima Vacacional, PTU
                        Dim aguinaldo_dia, pv, prod_dia As Double
                        aguinaldo_dia = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                        prod_dia = ((.Item("10").Total + .Item("19").Total + .Item("18").Total + _
                            .Item("17").Total + .Item("45").Total)) / vig

                        ' The integrated daily salary is the base for every part.
                        Dim sbc_diario As Double = mTRABAJADOR.SueldoIntegrado

                        Dim dr As DataRow()
                        Dim lrow As DataRow

                        Dim cpt, pdt, crpt, ivt, cvt As Double
                        Dim cvst, ivst As Integer

                        ' Takes the most recent rate row whose FECHA is at or before the current
                        ' moment (sorted descending, first row). Null columns become 0. If no row
                        ' matches, all rates stay 0 and every part comes out 0. cpt, pdt, crpt,
                        ' ivt and cvt are percents; cvst and ivst are multiples of uma_dif used as
                        ' salary caps.
                        dr = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                        If dr.Length > 0 Then
                            lrow = dr(0)
                            cpt = IIf(Not IsDBNull(lrow("cpt")), lrow("cpt"), 0)
                            pdt = IIf(Not IsDBNull(lrow("pdt")), lrow("pdt"), 0)
                            crpt = IIf(Not IsDBNull(lrow("crpt")), lrow("crpt"), 0)
                            ivt = IIf(Not IsDBNull(lrow("ivt")), lrow("ivt"), 0)
                            cvt = IIf(Not IsDBNull(lrow("cvt")), lrow("cvt"), 0)
                            cvst = IIf(Not IsDBNull(lrow("cvst")), lrow("cvst"), 0)
                            ivst = IIf(Not IsDBNull(lrow("ivst")), lrow("ivst"), 0)
                        End If

                        'Enfermedad General
                        base_cesv = (sbc_diario - (uma_dif * 3)) * (cpt / 100) * extra
                        ' "Enfermedad General" charges cpt% only on salary above three units, over
                        ' the extra days. A salary under three units gives a negative base, which
                        ' is clamped to 0. Example: salary 500, unit 100, cpt 1.1, extra 14 → (500
                        ' − 300) × 0.011 × 14 = 30.8.
                        If (base_cesv < 0) Then
                            base_cesv = 0
                        End If
                        'Prestaciones en Dinero
                        Dim pendn As Double = sbc_diario * (pdt / 100) * pend

                        ' This part and "Prestaciones en Dinero" apply crpt% and pdt% to the whole
                        ' integrated salary, over retro and pend days respectively, with no floor
                        ' or cap.
                        Dim crpt_f As Double = sbc_diario * (crpt / 100) * retro

                        'Invalidez y Vida
                        Dim izv As Double = 0

                        ' "Invalidez y Vida" caps the salary at ivst units. Example: unit 100,
                        ' ivst 25, salary 3000 → base 2500; ivt 0.625, seppd 13 → 2500 × 0.00625 ×
                        ' 13 = 203.125. Below the cap, the actual salary is used.
                        If (mTRABAJADOR.SueldoIntegrado >= (ivst * uma_dif)) Then
                            izv = (uma_dif * ivst) * (ivt / 100) * seppd
                        Else
                            izv = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * seppd
                        End If

                        'Cesantía y Vejez
                        Dim cesv As Double

                        ' "Cesantía y Vejez" uses the same cap rule with cvst units, the cvt rate
                        ' and patron days.
                        If (mTRABAJADOR.SueldoIntegrado >= (cvst * uma_dif)) Then
                            cesv = (uma_dif * cvst) * (cvt / 100) * patron
                        Else
                            cesv = (mTRABAJADOR.SueldoIntegrado) * (cvt / 100) * patron
                        End If

                        'menor a tres s.m.
                        If base_cesv < 0 Then
                            base_cesv = 0
                        End If

                        ' "52" holds all five parts, while "52A" holds only the two capped parts,
                        ' so on this path "52A" is always a portion of "52".
                        .Item("52").Total = base_cesv + pendn + crpt_f + izv + cesv
                        .Item("52A").Total = izv + cesv
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, overrides the "52A" value written by d_52_Imss with Cap1; otherwise that
    ''' value is kept. Exento and Gravado are reset to zero in both cases.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  mSALDOS As CLS_SALDOS_COLLECTION, _
                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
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


    ''' <summary>
    ''' Captured "52D" takes Cap1, otherwise its Total is left as it was. Exento and Gravado are
    ''' always reset to zero.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  mSALDOS As CLS_SALDOS_COLLECTION, _
                  mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' When captured, Cap1 goes into both "53" and "45", so the two stay equal. Otherwise "53"
    ''' mirrors "45", which must already be computed.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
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
    ''' Same pattern as "52A": Cap1 only when captured, with Exento and Gravado always zeroed.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 mSALDOS As CLS_SALDOS_COLLECTION, _
                 mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Only a captured value sets the Total; Exento and Gravado are not touched here.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado = True Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as "53B": a captured Cap1 becomes the Total; otherwise nothing changes.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado = True Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, "53D" is 0.1% of "53" only for company key "002" at month end with
    ''' TipoFactor SPA, SNA or SMB (keys compared after Trim). Example: "53" of 1200 gives 1.2. In
    ''' every other case the Total is left unchanged, and d_53_VALES_DESPENSA_ must run first.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim trab As CLS_TRABAJADORc = mTRABAJADOR

                Dim per As CLS_PERIODO = mPERIODO

                If .Item("53D").Capturado = True Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf ((trab.ClaveCompania.Trim() = "002") _
                            And per.IsMesFin _
                            And ((trab.TipoFactor.Trim() = "SPA") _
                                Or (trab.TipoFactor.Trim() = "SNA") _
                                Or (trab.TipoFactor.Trim() = "SMB"))) Then
                    .Item("53D").Total = (.Item("53").Total * 0.001)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' "54" and "54A" always receive the same amount. When captured, only a non-zero Cap1 is
    ''' applied, and a zero Cap1 leaves both unchanged. When not captured, both copy "42", then drop
    ''' to zero when the period's TipoNomina is 6.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim per As CLS_PERIODO = mPERIODO

                If .Item("54").Capturado = True Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If per.TipoNomina = 6 Then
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
    ''' Only a captured Cap1 sets "54D".
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado = True Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, sums "51", "51B" and "51C" as preliminary deductions. It then loads the
    ''' worker's kardex before passing perceptions ("PERC"), those deductions, "51A", "52" and
    ''' "NOGR" to CLS_CONCEPTO.CalculaPensionAlimenticia. "52" must already hold its final value for
    ''' this period.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim trab As CLS_TRABAJADORc = mTRABAJADOR

            Dim conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim per As CLS_PERIODO = mPERIODO

            If conceptos.Item("55").Capturado = True Then
                conceptos.Item("55").Total = conceptos.Item("55").Cap1
            Else
                Dim deducciones_preliminares As Double = _
                   (conceptos.Item("51").Total + conceptos.Item("51B").Total + conceptos.Item("51C").Total)

                trab.LoadKardexBasico()
                conceptos.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(trab.ClaveCompania, trab.Clave, per.TipoNomina, per.Clave, conceptos.Item("PERC").Total, _
                                 deducciones_preliminares, conceptos.Item("51A").Total, conceptos.Item("52").Total, 0, 0, 0, 0, 0, 0, conceptos.Item("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the "56" credit deduction: a captured amount wins. Otherwise, for credit types 1 to
    ''' 4, a day count (proportional or from period concepts) is multiplied by a percentage of
    ''' integrated salary, a fixed monthly amount, or a bimonthly multiple of a daily unit.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   mSALDOS As CLS_SALDOS_COLLECTION, _
                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dr() As DataRow
            Dim dias As Double
            Dim dur As Double

            Dim numero_faltas As Integer
            Dim SDI_diario As Double
            Dim pinf As Double = 0

            With mPERIODO
                Dim itr As CLS_TRABAJADORc = mTRABAJADOR


                ' dur, the month length used only for credit type 2, is a fixed 30 for factor
                ' category "C", otherwise the actual days of the start month.
                dur = IIf(itr.CategoriaFactor.Trim() = "C", 30, DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month))

                Dim mes_santo As Integer = 0

                ' Same extra-day condition as in d_52_Imss, but without the operacion check. It is
                ' added only in the non-proportional day count.
                If DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                    And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    mes_santo = 1
                End If

                With mCONCEPTOS.Item("56")
                    ' Captured cascade: the first non-zero of Cap1, Cap2, Cap3 becomes the Total,
                    ' or 0 when all are zero.
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else


                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else


                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            End If
                        End If
                    Else

                        ' Tipo_mov_infonavit of 1 forces the Total to zero. Credit types outside 1
                        ' to 4 leave the Total untouched.
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                            If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4) Then
                                Dim dt_at() As DataRow
                                Dim sql As String
                                ' The proportional count starts from DiasCalculoInfonavit and
                                ' subtracts one day per matching row. Rows come from gdtFALTAS
                                ' (types F, O, P, R, S) and gdtINCAPACIDADES (types I, M, T)
                                ' between the credit start date and the period end, with dates
                                ' written dd/MM/yyyy in the filters and quotes in the worker key
                                ' doubled. The result is floored at zero.
                                If (mTRABAJADOR.InfonavitProporcional) Then
                                    dias = mTRABAJADOR.DiasCalculoInfonavit
                                    numero_faltas = 0

                                    sql = "(cve146='" & itr.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(itr.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    dt_at = gdtFALTAS.Select(sql)
                                    numero_faltas = dt_at.Length
                                    sql = "(CLAVE_TRABAJADOR='" & itr.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(itr.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    dt_at = gdtINCAPACIDADES.Select(sql)

                                    numero_faltas = numero_faltas + dt_at.Length

                                    dias = dias - numero_faltas
                                    If dias <= 0 Then dias = 0
                                Else
                                    ' Otherwise the count is DNOM + DVAC + DIASC + DPEND + SEPD
                                    ' for the period, plus the extra day.
                                    dias = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                                    dias = dias + mes_santo

                                End If

                                ' Types 1 and 4 charge a percentage of the integrated salary per
                                ' day.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    Dim tope_uma As Double
                                    Dim UMA_DIFERENCIAL As Double

                                    ' For credits granted on or before the cutoff in the code,
                                    ' salary ÷ unit picks the gdtDESCUENTOsINFONAVIT row with
                                    ' Rango_inferior < ratio ≤ Rango_superior. A ValorCredito of
                                    ' 20, 25 or 30 selects that column, and any other value is
                                    ' used as the percent directly. With no matching row, pinf
                                    ' stays 0. Later grants use ValorCredito as the percent.
                                    If CDate(itr.FechaOtorgamiento) <= CDate("30/1/1998") Then
                                        UMA_DIFERENCIAL = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        tope_uma = mTRABAJADOR.SueldoIntegrado / UMA_DIFERENCIAL

                                        Dim r() As DataRow = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & tope_uma & " AND Rango_superior >= " & tope_uma)
                                        If (r.Length > 0) Then
                                            If (itr.ValorCredito = 20) Then
                                                pinf = r(0)("20%")
                                            ElseIf (itr.ValorCredito = 25) Then
                                                pinf = r(0)("25%")
                                            ElseIf (itr.ValorCredito = 30) Then
                                                pinf = r(0)("30%")
                                            Else
                                                pinf = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        pinf = mTRABAJADOR.ValorCredito
                                    End If

                                    ' Example: pinf 20, integrated salary 400, dias 15 → 20 × 400
                                    ' × 15 / 100 = 1200.
                                    .Total = (pinf * (mTRABAJADOR.SueldoIntegrado * dias)) / 100

                                    SDI_diario = mTRABAJADOR.SueldoIntegrado
                                    pinf = pinf / 100

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then

                                    ' Type 2 prorates a monthly amount: ValorCredito 900, dur 30,
                                    ' dias 15 → 450.
                                    .Total = (mTRABAJADOR.ValorCredito / dur) * dias

                                    SDI_diario = mTRABAJADOR.ValorCredito / 30


                                ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                    ' Type 3 doubles a monthly amount to a bimonthly one and
                                    ' prorates it by Dias_Bim. The multiplier is FactorSubcidio
                                    ' when positive, otherwise the selected daily unit. Example
                                    ' with the unit: unit 100, ValorCredito 30, Dias_Bim 61, dias
                                    ' 15 → 6000 / 61 × 15 ≈ 1475.41.
                                    If gPARAMS02.FactorSubcidio > 0 Then
                                        Dim porc_veces_vsm As Object = gPARAMS02.FactorSubcidio
                                        .Total = ((((porc_veces_vsm * CDbl(mTRABAJADOR.ValorCredito)) * 2) / mPERIODO.Dias_Bim) * dias)
                                        SDI_diario = CDbl(porc_veces_vsm * mTRABAJADOR.ValorCredito) / 30
                                    Else
                                        Dim UMA_DIFERENCIAL As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                        .Total = ((UMA_DIFERENCIAL * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * dias
                                        SDI_diario = (UMA_DIFERENCIAL * mTRABAJADOR.ValorCredito) / 30
                                    End If
                                End If
                            End If
                        Else
                            .Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets "56B".
    ''' </summary>
    Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado = True Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "56A" ignores the captured flag and takes the first non-zero of Cap1, Cap2, Cap3. Unlike
    ''' "56", all-zero captures leave the Total unchanged instead of zeroing it.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                Else
                    If .Item("56A").Cap2 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap2
                    Else
                        If .Item("56A").Cap3 <> 0 Then
                            .Item("56A").Total = .Item("56A").Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
