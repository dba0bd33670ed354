' Computes payroll deduction concepts 52 through 56 for one worker and period by reading and
' writing Total values in a shared concept collection keyed by concept code. Most methods follow
' one pattern: a concept flagged Capturado takes Cap1, or the first nonzero of Cap1 to Cap3, and
' otherwise it is derived from other concepts' totals, from gParams02 settings and from global
' DataTables. Several methods read totals that other methods write (53 reads 45, 53D reads 53, 54
' reads 42, 55 reads 51, 51A, 51B, 51C and 52, and 52 writes 52A and adds into DNOM), so those
' concepts must already be computed when each runs. Each method catches its own exceptions and
' shows them in a message box, and totals written before the failure are kept.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

''' <summary>
''' Contiene las Formulas del cls del formulario que componen la Nomina
''' </summary>
Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes the worker's social-security quota (concept 52) as the sum of five branch amounts.
    ''' Each branch is a rate from the newest dbPORCIMSS row, times a daily base, times a day count.
    ''' The method also writes the two capped branches into 52A. No value is returned; all results
    ''' are side effects on mCONCEPTOS.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                              ByVal operacion As String)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim Trabajador = mTRABAJADOR
            Dim SMD, UMA As Double
            '--OBTENER LA UMA O EL SALARIO SEGUN LA PARAMETRIZACION DEL CONCEPTO--
            SMD = IIf(CONCEPTOS.Item("52").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
            ' UMA gets the same value as SMD: UMA_Diario when concept 52 has AplicaUma = "SI",
            ' otherwise SalarioMinimoDf. Only UMA feeds the formulas below.
            UMA = IIf(CONCEPTOS.Item("52").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
            '----------------------------------------------------------------------

            Dim ultimodiames As Integer = Date.DaysInMonth(Year(mPeriodo.FechaInicial), Month(mPeriodo.FechaInicial))
            Dim diffaust, diffaust2 As Integer
            Dim acumfaltas As Integer

            diffaust = Manuales("DAUS").AcumuladoMensual
            diffaust = diffaust - (Manuales("DINCAP").AcumuladoMensual + Manuales("DIASM").AcumuladoMensual + Manuales("DIAST").AcumuladoMensual)
            If acumfaltas >= 7 Then
                diffaust = diffaust - 7
            Else
                diffaust = 0
            End If

            ' diffaust2 counts this period's DAUS days net of DINCAP, DIASM and DIAST. For
            ' example, 3 DAUS with 1 DINCAP gives 2. It is taken off the day count only for the
            ' two capped branches.
            diffaust2 = CONCEPTOS("DAUS").Total
            diffaust2 = diffaust2 - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            Dim diffaustT As Integer = diffaust + diffaust2
            diffaustT = IIf(diffaustT < 0, 0, diffaustT)

            ' Base day count is DVIG plus DPEND. It is also the starting point for every
            ' per-branch day count below.
            Dim DiasImss2 As Integer = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total

            Dim difaust3 As Integer = 0
            ' One extra day is added only when all of these hold: the month has 31 days, the
            ' period category starts with Q or M, the period is month end, the worker's factor
            ' category is "C", PagoConfianza is set and operacion is "N". For example, 30 DVIG
            ' days then become 31.
            If ultimodiames = 31 And (Mid(mPeriodo.Categoria, 1, 1) = "Q" Or Mid(mPeriodo.Categoria, 1, 1) = "M") And
                mPeriodo.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gParams02.PagoConfianza And
                operacion = "N" Then
                difaust3 = 1
            End If
            Dim oConcepto = mCONCEPTOS.Item("52")
            DiasImss2 += difaust3

            ' The three uncapped branches use the same count: base days minus DINCAP, DIASM and
            ' DIAST. For example, 31 minus 2 incapacity days gives 29.
            Dim DiasImss As Integer = DiasImss2 - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            Dim DiasIMSSCES As Integer = DiasImss2 - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            Dim DiasIMSSRT As Integer = DiasImss2 - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            ' The capped branches also subtract diffaust2. Continuing the example, 31 - 2 - 2 =
            ' 27.
            Dim DiasImssCESAUS As Integer = DiasImss2 - diffaust2 - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            Dim DiasImssRTAUS As Integer = DiasImss2 - diffaust2 - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            ' Clamping at zero keeps a period with more discounted days than base days from
            ' producing a negative quota.
            DiasImss = IIf(DiasImss < 0, 0, DiasImss)
            DiasIMSSCES = IIf(DiasIMSSCES < 0, 0, DiasIMSSCES)
            DiasIMSSRT = IIf(DiasIMSSRT < 0, 0, DiasIMSSRT)
            DiasImssCESAUS = IIf(DiasImssCESAUS < 0, 0, DiasImssCESAUS)
            DiasImssRTAUS = IIf(DiasImssRTAUS < 0, 0, DiasImssRTAUS)

            ' A captured amount takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
            ' zero. Only the Cap1 path also adds the amount into the DNOM total.
            If oConcepto.Capturado Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                    mCONCEPTOS.Item("DNOM").Total += oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                ' Workers whose daily salary is at or below SalarioMinimoDf get a zero quota. This
                ' comparison uses the minimum wage even when the concept is set to use UMA.
                If Trabajador.SueldoDiario <= gParams02.SalarioMinimoDf Then
                    CONCEPTOS("52").Total = 0
                Else
                    Dim sued As Double
                    sued = ((CONCEPTOS("DVAC").Total * CONCEPTOS("21").Total) + CONCEPTOS("30").Total) / 365

                    Dim sueb As Double
                    sueb = ((CONCEPTOS("10").Total + CONCEPTOS("19").Total + CONCEPTOS("18").Total + CONCEPTOS("17").Total + CONCEPTOS("45").Total) / DiasImss2)

                    Dim sueint As Double
                    ' The integrated daily salary is the base for all five branches.
                    sueint = Trabajador.SueldoIntegrado

                    Dim dr As DataRow()

                    ' Sorting by FECHA descending makes dr(0) the latest rate set dated no later
                    ' than the current moment. The filter uses the current time, not the period
                    ' dates.
                    dr = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    Dim datosimss As DataRow
                    Dim cpt, pdt, crpt, ivt, cvt As Double
                    Dim cvst, ivst As Integer
                    ' If no row matches, every rate and cap stays 0 and every branch computes 0. A
                    ' null column likewise falls back to 0.
                    If dr.Length > 0 Then
                        datosimss = dr(0)
                        cpt = IIf(Not IsDBNull(datosimss.Item("cpt")), datosimss.Item("cpt"), 0)
                        pdt = IIf(Not IsDBNull(datosimss.Item("pdt")), datosimss.Item("pdt"), 0)
                        crpt = IIf(Not IsDBNull(datosimss.Item("crpt")), datosimss.Item("crpt"), 0)
                        ivt = IIf(Not IsDBNull(datosimss.Item("ivt")), datosimss.Item("ivt"), 0)
                        cvt = IIf(Not IsDBNull(datosimss.Item("cvt")), datosimss.Item("cvt"), 0)
                        cvst = IIf(Not IsDBNull(datosimss.Item("cvst")), datosimss.Item("cvst"), 0)
                        ivst = IIf(Not IsDBNull(datosimss.Item("ivst")), datosimss.Item("ivst"), 0)
                    End If

                    Dim imssc, imssp, imssr As Double
                    Dim imssexp, imssexr As Double

                    ' Only salary above three times UMA is charged in this branch, and the result
                    ' is floored at zero. Example: sueint 500, UMA 100, cpt 0.4 and 29 days give
                    ' (500 - 300) * 0.004 * 29 = 23.2.
                    imssc = ((sueint - (UMA * 3)) * (cpt / 100)) * DiasIMSSCES
                    If imssc < 0 Then imssc = 0
                    ' These two branches apply their rates to the full integrated salary, each
                    ' with its own day count.
                    imssp = (sueint * (pdt / 100)) * DiasIMSS
                    imssr = (sueint * (crpt / 100)) * DiasIMSSRT
                    ' The base here is the lesser of the integrated salary and ivst times UMA. For
                    ' example, with ivst 25 and UMA 100 the cap is 2500, so a salary of 3000 is
                    ' charged as 2500 over the reduced day count.
                    If Trabajador.SueldoIntegrado >= (ivst * UMA) Then
                        imssexp = ((UMA * ivst) * (ivt / 100)) * DiasImssCESAUS
                    Else
                        imssexp = (Trabajador.SueldoIntegrado * (ivt / 100)) * DiasImssCESAUS
                    End If

                    ' This uses the same capping rule with cvst and cvt, and DiasImssRTAUS as the
                    ' day count.
                    If Trabajador.SueldoIntegrado >= (cvst * UMA) Then
                        imssexr = ((UMA * cvst) * (cvt / 100)) * DiasImssRTAUS
                    Else
                        imssexr = (Trabajador.SueldoIntegrado * (cvt / 100)) * DiasImssRTAUS
                    End If

                    If imssc < 0 Then imssc = 0
                    ' 52 holds all five branches, and 52A holds just the two capped ones, so 52A
                    ' is a portion already inside 52.
                    mCONCEPTOS("52").Total = imssc + imssp + imssr + imssexp + imssexr
                    mCONCEPTOS("52A").Total = imssexp + imssexr
                End If
            End If
        Catch ex As Exception
            ' On any error the message names the method, and totals assigned before the failure
            ' remain in the collection.
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 52A takes Cap1 only when captured; otherwise it keeps the value d_52_Imss wrote.
    ''' Exento and Gravado are always zeroed. If d_52_Imss ran after this method, its computed value
    ''' would replace a captured 52A.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("52A").Capturado Then
                CONCEPTOS("52A").Total = CONCEPTOS("52A").Cap1
            End If

            '**********CALCULAR 52A - 01/09/2013 **********************************************
            CONCEPTOS("52A").Exento = 0
            CONCEPTOS("52A").Gravado = 0


            '****************************************************************
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 52D takes Cap1 when captured and otherwise keeps its existing Total. Its Exento and
    ''' Gravado are always set to zero.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("52D").Capturado Then
                CONCEPTOS("52D").Total = CONCEPTOS("52D").Cap1
            End If
            '**********CALCULAR 52D - 01/09/2013 **********************************************
            CONCEPTOS("52D").Exento = 0
            CONCEPTOS("52D").Gravado = 0


            '****************************************************************
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 53 and 45 are kept equal. A captured 53 amount is also written into 45, so later
    ''' readers of 45 see it; otherwise 53 copies the current 45 total.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("53").Capturado Then
                CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
                CONCEPTOS("45").Total = CONCEPTOS("53").Cap1
            Else
                CONCEPTOS("53").Total = CONCEPTOS("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53A follows the same pattern as 52A: it takes Cap1 only when captured, its Total is
    ''' otherwise left as is, and its Exento and Gravado are zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("53A").Capturado Then
                CONCEPTOS("53A").Total = CONCEPTOS("53A").Cap1
            End If
            CONCEPTOS("53A").Exento = 0
            CONCEPTOS("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53B changes only when captured, taking Cap1; otherwise its Total is untouched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("53B").Capturado Then
                CONCEPTOS("53B").Total = CONCEPTOS("53B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 53C changes only when captured, taking Cap1; otherwise its Total is untouched.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("53C").Capturado Then
                CONCEPTOS("53C").Total = CONCEPTOS("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uncaptured 53D is a fixed fraction of 53. For example, a 53 total of 1000 gives 1. It must
    ''' run after d_53_VALES_DESPENSA_ to see the final 53.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("53D").Capturado Then
                CONCEPTOS("53D").Total = CONCEPTOS("53D").Cap1
            Else
                CONCEPTOS("53D").Total = CONCEPTOS("53").Total * 0.001
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 54 and 54A always receive the same amount. A captured 54 whose Cap1 is zero leaves
    ''' both untouched. The calculated path copies concept 42 and forces both to zero for TipoNomina
    ''' 6.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim Periodo = mPERIODO

            If CONCEPTOS("54").Capturado Then 'captura
                If CONCEPTOS("54").Cap1 <> 0 Then
                    CONCEPTOS("54").Total = CONCEPTOS("54").Cap1
                    CONCEPTOS("54A").Total = CONCEPTOS("54").Cap1
                End If
            Else 'calculado
                CONCEPTOS("54").Total = CONCEPTOS("42").Total
                CONCEPTOS("54A").Total = CONCEPTOS("42").Total
                If Periodo.TipoNomina = 6 Then
                    CONCEPTOS("54").Total = 0
                    CONCEPTOS("54A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 54D changes only when captured, taking Cap1.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("54D").Capturado Then
                CONCEPTOS("54D").Total = CONCEPTOS("54D").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uncaptured 55 is delegated to CLS_CONCEPTO.CalculaPensionAlimenticia. It passes the worker
    ''' and period keys, PERC, the sum of 51, 51B and 51C, then 51A, 52, six zeros and NOGR.
    ''' LoadKardexBasico is called on the worker just before the call.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO
            If CONCEPTOS("55").Capturado Then
                CONCEPTOS("55").Total = CONCEPTOS("55").Cap1
            Else
                Dim totalisr As Double
                totalisr = CONCEPTOS("51").Total + CONCEPTOS("51B").Total + CONCEPTOS("51C").Total
                Trabajador.LoadKardexBasico()
                CONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(Trabajador.ClaveCompania, Trabajador.Clave, Periodo.TipoNomina, Periodo.Clave, CONCEPTOS("PERC").Total, totalisr, CONCEPTOS("51A").Total, CONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, CONCEPTOS("NOGR").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56 is captured as the first nonzero Cap value. Otherwise it is zero when
    ''' Tipo_mov_infonavit is 1 and is computed for TipoCredito 1 to 4. Any other credit type leaves
    ''' Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oConcepto As CLS_CONCEPTO
            Dim Periodo = mPERIODO
            Dim Trabajador = mTRABAJADOR

            Dim oldDIASCALC, SBM_FECH_Actual, Valor_SM As Double

            Dim valor = 0.0

            ' The divisor for credit type 2 is 30 for factor category "C", otherwise the days in
            ' the period's starting month.
            oldDIASCALC = IIf(Trabajador.CategoriaFactor.Trim() = "C", 30, Date.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month))
            Dim difaust3 As Integer = 0
            ' This is the same extra-day rule as in d_52_Imss, except it does not test operacion.
            If Date.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month) = 31 And (Mid(mPeriodo.Categoria, 1, 1) = "Q" Or Mid(mPeriodo.Categoria, 1, 1) = "M") And
                mPeriodo.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gParams02.PagoConfianza Then
                difaust3 = 1
            End If

            oConcepto = mCONCEPTOS("56")


            If oConcepto.Capturado Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    oConcepto.Total = 0
                    Exit Function
                End If
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then


                    'VERIFICAR SI EL TRABAJADOR TEINE DERECHO A INFONAVIT PROPORCIONAL DEBIDO A QUE AUN NO COMPLETA LA CANTIDAD DE DIAS TRABAJADOS A LOS CUALES TENGA DERECHO SEGUN LA AYUDA 
                    '08/10/2016 respectivo
                    Dim difins, difaccident, distotal As Integer
                    Dim diasinfonavit As Double

                    ' Proportional credits start from DiasCalculoInfonavit and subtract one day
                    ' per matching row. Rows come from gdtFALTAS (types F, O, P, R, S) and
                    ' gdtINCAPACIDADES (types I, M, T), dated from the credit start to the period
                    ' end. The result is floored at 0. Example: 60 - 3 - 2 = 55.
                    If mTRABAJADOR.InfonavitProporcional Then
                        diasinfonavit = mTRABAJADOR.DiasCalculoInfonavit
                        ' The trimmed worker key and dd/MM/yyyy-formatted dates are concatenated
                        ' into the Select filter text.
                        Dim finsalud As String = "(cve146='" & Trabajador.Clave.Trim() & "') and (fha194>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        Dim drinsalud As DataRow()
                        drinsalud = gdtFALTAS.Select(finsalud)
                        difins = drinsalud.Length

                        Dim difftrab As String = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim() & "') and (FECHA>='" & Format(Trabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        Dim drdiffaltas As DataRow()
                        drdiffaltas = gdtINCAPACIDADES.Select(difftrab)
                        difaccident = drdiffaltas.Length

                        distotal = difins + difaccident

                        diasinfonavit -= distotal

                        If diasinfonavit <= 0 Then
                            diasinfonavit = 0
                        End If
                    Else
                        ' Non-proportional credits count DNOM, DVAC, DIASC, DPEND and SEPD days,
                        ' plus the month-end extra day.
                        diasinfonavit = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        diasinfonavit += difaust3
                    End If


                    '*****************************************************************************

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'PORCENTAJE
                        Dim dr2 As DataRow()

                        ' For credit types 1 and 4 granted on or before a fixed cutoff date, the
                        ' percentage comes from gdtDESCUENTOsINFONAVIT. The column "20%", "25%" or
                        ' "30%" is chosen by ValorCredito. Other values, or later grants, use
                        ' ValorCredito itself as the percent. If no row matches, valor stays 0.
                        If DateTime.Compare(Trabajador.FechaOtorgamiento, CDate("30/1/1998")) <= 0 Then
                            Valor_SM = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)

                            ' Salary is measured in multiples of UMA or minimum wage. For example,
                            ' 450 / 150 = 3 selects the row where Rango_inferior < 3 and
                            ' Rango_superior >= 3.
                            SBM_FECH_Actual = Trabajador.SueldoIntegrado / Valor_SM

                            dr2 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SBM_FECH_Actual & " AND Rango_superior >= " & SBM_FECH_Actual)
                            If dr2.Length > 0 Then
                                If Trabajador.ValorCredito = 20 Then
                                    valor = CDbl(dr2(0)("20%"))
                                ElseIf Trabajador.ValorCredito = 25 Then
                                    valor = CDbl(dr2(0)("25%"))
                                ElseIf Trabajador.ValorCredito = 30 Then
                                    valor = CDbl(dr2(0)("30%"))
                                Else
                                    valor = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            valor = mTRABAJADOR.ValorCredito
                        End If

                        ' Example: a 20 percent rate, salary 500 and 30 days give 20 * 15000 / 100
                        ' = 3000.
                        oConcepto.Total = (valor * (mTRABAJADOR.SueldoIntegrado * diasinfonavit)) / 100
                        Dim sueint, valorc As Double
                        sueint = mTRABAJADOR.SueldoIntegrado
                        valorc = valor / 100
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then 'VSM
                        ' A type 2 credit spreads the fixed ValorCredito over oldDIASCALC days.
                        ' For example, 3000 / 30 * 15 days = 1500.
                        oConcepto.Total = (mTRABAJADOR.ValorCredito / oldDIASCALC) * diasinfonavit

                        Dim vsm, valorc As Double
                        vsm = mTRABAJADOR.ValorCredito
                        valorc = vsm / 30
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        'Subsidio Patronal
                        Dim subsidio As Double
                        ' A type 3 credit multiplies ValorCredito by FactorSubcidio when that
                        ' factor is positive, and otherwise by UMA or minimum wage. The result is
                        ' doubled, divided by the period's Dias_Bim and multiplied by the days.
                        ' Example: 100 * 10 * 2 / 61 * 30 is about 983.6.
                        If gParams02.FactorSubcidio > 0 Then
                            subsidio = gParams02.FactorSubcidio
                            oConcepto.Total = ((subsidio * mTRABAJADOR.ValorCredito) * 2 / Periodo.Dias_Bim * diasinfonavit)
                            Dim vsm, valorc As Double
                            vsm = subsidio * mTRABAJADOR.ValorCredito
                            valorc = vsm / 30
                        Else
                            Dim SM_VIGENTE As Double
                            SM_VIGENTE = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gParams02.UMA_Diario, gParams02.SalarioMinimoDf)
                            oConcepto.Total = ((SM_VIGENTE * mTRABAJADOR.ValorCredito) * 2 / Periodo.Dias_Bim * diasinfonavit)

                            Dim vsm, valorc As Double
                            vsm = SM_VIGENTE * mTRABAJADOR.ValorCredito
                            valorc = vsm / 30
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56B changes only when captured, taking Cap1.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("56B").Capturado Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 56A ignores the Capturado flag. It takes the first nonzero of Cap1 to Cap3 and
    ''' leaves Total unchanged when all three are zero.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOs = mCONCEPTOS
            If gCONCEPTOs("56A").Cap1 <> 0 Then
                gCONCEPTOs("56A").Total = gCONCEPTOs("56A").Cap1
            ElseIf gCONCEPTOs("56A").Cap2 <> 0 Then
                gCONCEPTOs("56A").Total = gCONCEPTOs("56A").Cap2
            ElseIf gCONCEPTOs("56A").Cap3 <> 0 Then
                gCONCEPTOs("56A").Total = gCONCEPTOs("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 56C uses the same first-nonzero capture rule as 56A, with no Capturado check. When
    ''' all three Cap values are zero its Total keeps its previous value.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gCONCEPTOs = mCONCEPTOS
            If gCONCEPTOs("56C").Cap1 <> 0 Then
                gCONCEPTOs("56C").Total = gCONCEPTOs("56C").Cap1
            ElseIf gCONCEPTOs("56C").Cap2 <> 0 Then
                gCONCEPTOs("56C").Total = gCONCEPTOs("56C").Cap2
            ElseIf gCONCEPTOs("56C").Cap3 <> 0 Then
                gCONCEPTOs("56C").Total = gCONCEPTOs("56C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " + ex.Message)
        End Try

    End Function

End Class
