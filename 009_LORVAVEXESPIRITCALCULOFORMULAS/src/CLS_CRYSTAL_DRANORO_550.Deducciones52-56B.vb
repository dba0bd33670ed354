' Computes or copies payroll deduction totals for concept codes 52 through 56B, with every method
' reading and writing entries of the concept collection it is given, keyed by concept code. Most
' methods follow one pattern: when the concept is marked Capturado the captured amount becomes its
' Total, and otherwise the Total is either left alone or derived from other concepts and worker
' data. Several read totals that other code must already have written (53 reads 45, 53D reads 53,
' 54 reads 42, 55 reads PERC, 51, 51A, 51B, 51C, 52 and NOGR), so call order matters. Concept 52
' uses the newest row of a rate table and caps some parts at a multiple of a daily base, while 56
' prorates a credit discount by counted days. Each method catches any exception, shows it in a
' MessageBox and does not rethrow, so totals keep whatever was written before the failure.
#Region "IMPORTACIONES"

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CONCEPTOS.CLS_CONCEPTO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.UTILERIAS

#End Region

Partial Public Class CLS_CRYSTAL_DRANORO_550 : Implements I_FORMULARIO

#Region "Conceptos de Nomina calculados y capturados"

    ''' <summary>
    ''' Builds concept 52 as the sum of five parts, each a rate from dbPORCIMSS applied to the
    ''' integrated salary (or a capped or reduced form of it) times a day count, and writes the last
    ''' two parts, and only those, into 52A as well.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal operacion As String)
        Try
            ''*********************************
            Dim lc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ltrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim lanuales As CLS_COLLECTION_CONCEPTOS = mANUALES
            ''*********************************
            Dim salminimo As Double = IIf(lc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim salminimobim As Double = IIf(lc("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ''Dias del mes
            Dim diasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            'dias de descuento imss
            Dim diasdescuentoAus As Integer = lanuales("DAUS").AcumuladoMensual
            ' Incapacity-type days are removed from absence days so the same day is not discounted
            ' twice; for example DAUS 5 with DINCAP 2 and no DIASM or DIAST leaves 3.
            diasdescuentoAus -= lanuales("DINCAP").AcumuladoMensual + lanuales("DIASM").AcumuladoMensual + lanuales("DIAST").AcumuladoMensual

            Dim diasTranscurridos As Integer
            If (diasTranscurridos >= 7) Then 'valida que sean mas de 6 dias para evitar orden de calculo
                diasdescuentoAus -= 7
            Else
                diasdescuentoAus = 0
            End If

            ' Current-period absence days net of the same three incapacity-type concepts; DAUS 3
            ' with DINCAP 1 gives 2, and a negative result is possible here and is kept in
            ' DiasImss4 and DiasImss5.
            Dim diasNvsDscto As Integer = lc("DAUS").Total
            diasNvsDscto -= lc("DINCAP").Total + lc("DIASM").Total + lc("DIAST").Total
            Dim diasNvsDsctoTotal As Integer = diasdescuentoAus + diasNvsDscto
            ' Clamped at zero so a surplus of incapacity days never raises the total.
            diasNvsDsctoTotal = IIf(diasNvsDsctoTotal < 0, 0, diasNvsDsctoTotal)
            ' Paid days are DVIG plus DPEND; this is also the divisor for FA below.
            Dim diasPag As Integer = lc("DVIG").Total + lc("DPEND").Total
            Dim diasPagAdic As Integer = 0

            'valida que sean dos quincenas completas 31 dias 
            If (diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And ltrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N") Then
                ' For example DVIG 15 with no DPEND in a qualifying 31-day month gives diasPag 16.
                diasPagAdic = 1
            End If

            Dim lc52 = mCONCEPTOS("52")
            diasPag += diasPagAdic
            ' The first three parts count paid days less incapacity-type days; diasPag 16 with
            ' DINCAP 2 gives 14.
            Dim DiasImss As Integer = diasPag - (lc("DINCAP").Total + lc("DIASM").Total + lc("DIAST").Total)
            Dim DiasImss2 As Integer = diasPag - (lc("DINCAP").Total + lc("DIASM").Total + lc("DIAST").Total)
            Dim DiasImss3 As Integer = diasPag - (lc("DINCAP").Total + lc("DIASM").Total + lc("DIAST").Total)
            ' The two capped parts also subtract current-period absence days, so 16 paid days, 1
            ' absence and 2 incapacity days give 13.
            Dim DiasImss4 As Integer = diasPag - diasNvsDscto - (lc("DINCAP").Total + lc("DIASM").Total + lc("DIAST").Total)
            Dim DiasImss5 As Integer = diasPag - diasNvsDscto - (lc("DINCAP").Total + lc("DIASM").Total + lc("DIAST").Total)
            ' Each count is clamped at zero so no part of the deduction can turn negative through
            ' its day count.
            DiasImss = IIf(DiasImss < 0, 0, DiasImss)
            DiasImss2 = IIf(DiasImss2 < 0, 0, DiasImss2)
            DiasImss3 = IIf(DiasImss3 < 0, 0, DiasImss3)
            DiasImss4 = IIf(DiasImss4 < 0, 0, DiasImss4)
            DiasImss5 = IIf(DiasImss5 < 0, 0, DiasImss5)

            ' A captured amount replaces the calculation, taken from Cap1, then Cap2, then Cap3.
            ' 52A is not updated on this path.
            If lc52.Capturado Then ' Si se captura IMSS Obrero
                If (lc52.Cap1 <> 0) Then
                    lc52.Total = lc52.Cap1
                ElseIf (lc52.Cap2 <> 0) Then
                    lc52.Total = lc52.Cap2
                ElseIf (lc52.Cap3 <> 0) Then
                    lc52.Total = lc52.Cap3
                Else
                    lc52.Total = 0
                End If
            Else
                ' Workers whose daily salary is below SalarioMinimoDf times 1.0452 get zero for 52
                ' and the method returns at once, leaving 52A as it was; this test uses
                ' SalarioMinimoDf whatever AplicaUma says.
                If (ltrabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    lc("52").Total = 0
                    Exit Function
                End If

                Dim INFONAVT As Double = ((lc("DVAC").Total * lc("21").Total) + lc("30").Total) / 365

                Dim FA = (lc("10").Total + lc("19").Total + lc("18").Total + lc("17").Total + lc("45").Total) / diasPag 'dias pagados
                'valores de descuentos imss
                Dim sdIntegrado As Double = ltrabajador.SueldoIntegrado
                Dim rows As DataRow()
                ' Rows with FECHA up to the current moment, newest first, so rows(0) is the rate
                ' set in force now.
                rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                Dim cpt As Double
                Dim pdt As Double
                Dim crpt As Double
                Dim ivt As Double
                Dim cvt As Double
                Dim cvst As Integer
                Dim ivst As Integer
                ' With no matching row every rate stays zero, so all five parts and both totals
                ' come out zero.
                If (rows.Length > 0) Then
                    Dim row As DataRow = rows(0)
                    ' A DBNull column counts as zero; cvst and ivst are whole multiples of the
                    ' daily base that act as salary caps below.
                    cpt = IIf(Not IsDBNull(row("cpt")), row("cpt"), 0)
                    pdt = IIf(Not IsDBNull(row("pdt")), row("pdt"), 0)
                    crpt = IIf(Not IsDBNull(row("crpt")), row("crpt"), 0)
                    ivt = IIf(Not IsDBNull(row("ivt")), row("ivt"), 0)
                    cvt = IIf(Not IsDBNull(row("cvt")), row("cvt"), 0)
                    cvst = IIf(Not IsDBNull(row("cvst")), row("cvst"), 0)
                    ivst = IIf(Not IsDBNull(row("ivst")), row("ivst"), 0)

                End If
                'Obrero
                Dim cpto As Double = (sdIntegrado - (salminimo * 3)) * (cpt / 100) * DiasImss
                ' This part charges only the salary above three daily bases: integrated 500, base
                ' 100, rate 0.4 and 14 days give (500 - 300) * 0.004 * 14 = 11.2, and a salary
                ' below 300 gives zero.
                cpto = IIf(cpto < 0, 0, cpto)
                ' These two parts apply their rate to the full integrated salary with the plain
                ' day count.
                Dim pd As Double = sdIntegrado * (pdt / 100) * DiasImss2
                Dim crpt_obrero As Double = sdIntegrado * (crpt / 100) * DiasImss3
                Dim ivt_obrero As Double
                ' The salary used is capped at ivst daily bases: with ivst 25 and base 100 a
                ' salary of 3000 is charged as 2500, while 500 is charged as 500.
                If ltrabajador.SueldoIntegrado >= (ivst * salminimo) Then
                    ivt_obrero = (salminimo * ivst) * (ivt / 100) * DiasImss4
                Else
                    ivt_obrero = ltrabajador.SueldoIntegrado * (ivt / 100) * DiasImss4
                End If
                Dim cvt_obrero As Double
                ' Same cap rule with cvst and rate cvt, using the day count that also excludes
                ' current absences.
                If ltrabajador.SueldoIntegrado >= (cvst * salminimo) Then
                    cvt_obrero = (salminimo * cvst) * (cvt / 100) * DiasImss5
                Else
                    cvt_obrero = ltrabajador.SueldoIntegrado * (cvt / 100) * DiasImss5
                End If

                cpto = IIf(cpto < 0, 0, cpto)
                'TOTAL DE CONCEPTO
                lc("52").Total = cpto + pd + crpt_obrero + ivt_obrero + cvt_obrero
                ' 52A receives only the two capped parts, so it is always a portion of the 52
                ' total computed here.
                lc("52A").Total = ivt_obrero + cvt_obrero
            End If 'fin  IMSS Obrero
        Catch ex As Exception
            ' On any failure the error is shown and totals keep the values written before it.
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps whatever 52A total d_52_Imss left unless 52A is captured, in which case Cap1 replaces
    ''' it even when Cap1 is zero.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                ' Exento and Gravado are zeroed on both paths, captured or not.
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 52A: Cap1 only when captured, with Exento and Gravado always zeroed.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps 53 and 45 equal: a captured Cap1 is written to both, otherwise 53 takes the 45 total
    ''' computed earlier.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    ' Writing 45 here means later code that reads 45 sees the captured amount, not
                    ' the earlier calculated one.
                    .Item("45").Total = .Item("53").Cap1
                Else
                    'aqui se pasa el valor calculado anteriormente
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 becomes the total; otherwise the total is left untouched, and Exento and
    ''' Gravado are zeroed either way.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; unlike 53A, Exento and Gravado are not touched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 53B: a captured Cap1 sets the total and nothing changes otherwise.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 wins; otherwise the total is derived from 53 only for one company key at month
    ''' end and three TipoFactor codes, and is left unchanged for everyone else.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ltrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim lperiodo As CLS_PERIODO = mPERIODO

                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf ltrabajador.ClaveCompania.Trim = "002" And lperiodo.IsMesFin = True And (ltrabajador.TipoFactor.Trim = "SPA" Or ltrabajador.TipoFactor.Trim = "SNA" Or ltrabajador.TipoFactor.Trim = "SMB") Then
                    ' Reads the 53 total, so d_53_VALES_DESPENSA_ must run first; a 53 total of
                    ' 1000 gives 1.
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the savings-fund amount into both 54 and 54A.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lperiodo As CLS_PERIODO = mPERIODO
                If .Item("54").Capturado Then
                    ' A captured concept with Cap1 zero leaves both 54 and 54A unchanged rather
                    ' than setting them to zero.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1

                    End If
                Else
                    ' Copies the 42 total computed earlier into both concepts.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' The single-line If applies to both statements after the colon, so TipoNomina
                    ' 6 zeroes 54 and 54A together.
                    If lperiodo.TipoNomina = 6 Then .Item("54").Total = 0 : .Item("54A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; otherwise it is left as it is.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses captured Cap1 when present, otherwise delegates the calculation to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia with totals already in the collection.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim lperiodo As CLS_PERIODO = mPERIODO
                    If .Item("55").Capturado Then
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        ' The 51, 51B and 51C totals are summed and passed as one argument,
                        ' separate from the PERC total.
                        Dim PERC_Value As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                        ' The worker's kardex is loaded just before the call, so this must stay
                        ' ahead of CalculaPensionAlimenticia.
                        mTRABAJADOR.LoadKardexBasico()
                        ' Besides the keys and the PERC, summed 51, 51A, 52 and NOGR totals, six
                        ' arguments are passed as fixed zeros.
                        .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, lperiodo.TipoNomina, lperiodo.Clave, .Item("PERC").Total, PERC_Value, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 56 from the worker's credit type and value, prorated by a day count that is
    ''' either proportional from credit start or built from period day concepts.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim exent As Double = 0
        Try
            Dim lp As CLS_PERIODO = mPERIODO
            Dim lt As CLS_TRABAJADORc = mTRABAJADOR
            ' Workers in category "C" use a 30-day month; others use the calendar days of the
            ' start month, and this value only feeds credit type 2.
            Dim diasMes As Double = IIf(lt.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(lp.FechaInicial.Year, lp.FechaInicial.Month))


            'valida que sean dos quincenas completas 31 dias 
            Dim DiasPagosAdic As Integer = 0
            ' Same extra-day rule as concept 52 except that no operacion check applies here.
            If (Date.DaysInMonth(lp.FechaInicial.Year, lp.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And lt.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True) Then
                DiasPagosAdic = 1
            End If

            Dim lc As CLS_CONCEPTO = mCONCEPTOS("56")
            With lc
                ' The first nonzero of Cap1, Cap2 and Cap3 is used, and all three zero gives a
                ' total of zero.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Tipo_mov_infonavit 1 forces a zero total and ends the method.
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        .Total = 0
                        Exit Function
                    End If

                    ' Credit types other than 1 to 4 leave the 56 total unchanged.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        Dim infonavit As Double

                        Dim diasContables As Double

                        Dim faltaSearch As String
                        Dim faltaRows() As Data.DataRow

                        Dim incapSearch As String
                        Dim incapRows() As Data.DataRow
                        Dim incapaFalta As Integer

                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' per matching absence row and per incapacity row dated from the credit
                        ' start to the period end.
                        If mTRABAJADOR.InfonavitProporcional Then
                            diasContables = mTRABAJADOR.DiasCalculoInfonavit

                            ''*************** descuento faltas***********************

                            faltaSearch = "(cve146='" & lt.Clave.Trim &
                                "') and (fha194>='" & Format(lt.FechaIniciaCredito, "dd/MM/yyyy") &
                                "' and fha194<='" & Format(lp.FechaFinal, "dd/MM/yyyy") &
                                "') and (tipo IN ('F','O','P','R','S'))"

                            ' Dates in the filter are formatted dd/MM/yyyy, and only absence types
                            ' F, O, P, R and S are counted.
                            faltaRows = gdtFALTAS.Select(faltaSearch)


                            incapaFalta = faltaRows.Length
                            ''*************** descuento incapacidades***********************
                            incapSearch = "(CLAVE_TRABAJADOR='" & lt.Clave.Trim &
                                "') and (FECHA>='" & Format(lt.FechaIniciaCredito, "dd/MM/yyyy") &
                                "' and FECHA<='" & Format(lp.FechaFinal, "dd/MM/yyyy") &
                                "') and (tipo in ('I','M','T'))"

                            incapRows = gdtINCAPACIDADES.Select(incapSearch)


                            incapaFalta = incapaFalta + incapRows.Length

                            diasContables = diasContables - incapaFalta
                            ' The count is floored at zero, so heavy absence gives a zero
                            ' deduction rather than a negative one.
                            If (diasContables <= 0) Then
                                diasContables = 0
                            End If
                            ''*************** descuento incapacidades***********************
                        Else
                            ' Otherwise the days are DNOM, DVAC, DIASC, DPEND and SEPD plus the
                            ' extra day, so 15 DNOM days in a qualifying month give 16.
                            diasContables = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            diasContables = diasContables + DiasPagosAdic
                        End If

                        ' Types 1 and 4 charge a percentage of the integrated salary for each
                        ' counted day.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            Dim valorInfonavit As Double = 0.0
                            ' For credits granted up to the literal cutoff, the percentage comes
                            ' from the table row whose range holds the salary measured in daily
                            ' bases; later credits use ValorCredito directly.
                            If (lt.FechaOtorgamiento <= "30/1/1998") Then
                                Dim salarioMinimo As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Integrated 450 over a base of 100 gives 4.5, matching the row
                                ' with Rango_inferior below 4.5 and Rango_superior at least 4.5.
                                Dim veces As Double = mTRABAJADOR.SueldoIntegrado / salarioMinimo

                                Dim searchDescInfonavit As String = "Rango_inferior < " & veces & " AND Rango_superior >= " & veces
                                Dim infonavitRows() As Data.DataRow

                                infonavitRows = gdtDESCUENTOsINFONAVIT.Select(searchDescInfonavit)

                                If (infonavitRows.Length > 0) Then
                                    ' ValorCredito 20, 25 or 30 selects that column; any other
                                    ' value is used as the percentage itself, and with no matching
                                    ' row the percentage stays zero.
                                    If (lt.ValorCredito = 20) Then
                                        valorInfonavit = infonavitRows(0)("20%")
                                    ElseIf (lt.ValorCredito = 25) Then
                                        valorInfonavit = infonavitRows(0)("25%")
                                    ElseIf (lt.ValorCredito = 30) Then
                                        valorInfonavit = infonavitRows(0)("30%")
                                    Else
                                        valorInfonavit = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                valorInfonavit = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage 20, integrated 450 and 16 days give 20 * 7200 / 100 =
                            ' 1440.
                            .Total = valorInfonavit * (mTRABAJADOR.SueldoIntegrado * diasContables) / 100
                            infonavit = (mTRABAJADOR.SueldoIntegrado) * (valorInfonavit / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount prorated by days: 3000 over a 30-day month
                            ' for 16 days gives 1600.
                            .Total = mTRABAJADOR.ValorCredito / diasMes * diasContables
                            infonavit = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' Type 3 multiplies ValorCredito by FactorSubcidio when it is
                            ' positive, otherwise by the chosen daily base, then doubles it and
                            ' prorates over Dias_Bim.
                            If (gPARAMS02.FactorSubcidio > 0) Then
                                Dim fs As Object = gPARAMS02.FactorSubcidio
                                .Total = fs * mTRABAJADOR.ValorCredito * 2 / lp.Dias_Bim * diasContables
                                infonavit = CDbl(fs * mTRABAJADOR.ValorCredito) / 30
                            Else
                                Dim smg As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' A base of 100, ValorCredito 15, Dias_Bim 61 and 16 days give 100
                                ' * 15 * 2 / 61 * 16, about 786.89.
                                .Total = smg * mTRABAJADOR.ValorCredito * 2 / lp.Dias_Bim * diasContables
                                infonavit = (smg * mTRABAJADOR.ValorCredito) / 30
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; otherwise it is left as it is.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; when all three
    ''' are zero the total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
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

#End Region '*********************************************************************************************************************************

End Class
