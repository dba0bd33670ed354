' Computes payroll deductions for concepts 52 through 56B. Each method reads and writes the Total,
' and sometimes the Exento and Gravado, of entries in the period's shared concepts collection,
' keyed by concept code. A concept marked Capturado takes its captured amount. Otherwise the
' method derives the amount from worker and period data, global parameters, other concepts and
' global DataTables (dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES, gdtDESCUENTOsINFONAVIT). Several
' methods read totals that others write (53 reads 45, 53D reads 53, 55 reads 52, and 52 writes
' 52A), so call order decides what each one sees. Every method catches any exception, shows its
' message in a message box and does not rethrow.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_CRYSTAL_MOS
Implements I_FORMULARIO



    ''' <summary>
    ''' Computes the IMSS quota (concept 52) as five rate-times-days parts on the integrated salary,
    ''' and also stores the IVT plus CVT share in 52A. operacion only matters when deciding whether
    ''' the 31st day is added; mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                       operacion As String)
        Try

            ' Calculo de Cuota IMSS Diaria

            Dim c52 As CLS_CONCEPTO
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mA As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc

            ' The reference daily wage for the three-wage excess and for the IVT/CVT caps is the
            ' UMA when concept 52 has AplicaUma = "SI", otherwise the DF minimum wage.
            Dim mSMG As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mSMM As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Calendar days of the month holding the period start; below it only detects 31-day
            ' months.
            Dim mDiasDelMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim FORCENOINCAP As Integer
            Dim DiasAusentismoMes As Integer

            Dim cpt As Double
            Dim pdt As Double
            Dim ivt As Double
            Dim cvt As Double

            Dim crpt As Double
            Dim cvst As Integer
            Dim ivst As Integer



            Dim pdc As Integer
            Dim pdy As Integer


            mC = mCONCEPTOS
            mT = mTRABAJADOR
            mA = mANUALES

            FORCENOINCAP = mA("DAUS").AcumuladoMensual

            FORCENOINCAP = FORCENOINCAP - (mA("DINCAP").AcumuladoMensual + mA("DIASM").AcumuladoMensual + mA("DIAST").AcumuladoMensual)

            If DiasAusentismoMes >= 7 Then
                FORCENOINCAP = FORCENOINCAP - 7
            Else
                FORCENOINCAP = 0
            End If

            ' Absence days in this period minus the three incapacity day counts; this value is
            ' subtracted only from the IVT and CVT day counts.
            Dim FORCENOINCAPO As Integer = mC("DAUS").Total
            FORCENOINCAPO = FORCENOINCAPO - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)

            Dim TOTALFORCENOINCAP As Integer = 0
            TOTALFORCENOINCAP = FORCENOINCAP + FORCENOINCAPO

            TOTALFORCENOINCAP = IIf(TOTALFORCENOINCAP < 0, 0, TOTALFORCENOINCAP)

            ' The base day count XX is DVIG plus DPEND; every part's day count starts from it.
            Dim XX As Integer = mC("DVIG").Total + mC("DPEND").Total
            Dim precqna As Integer = 0

            'revisar trabajadores quincenales pasan a mensual
            If mDiasDelMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                And mPERIODO.IsMesFin And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                ' On a 31-day month, a Q or M period that closes the month, for a category C
                ' worker with PagoConfianza enabled in an "N" run, counts one extra day so the
                ' 31st is charged.
                precqna = 1
            End If


            c52 = mCONCEPTOS("52")


            XX = XX + precqna


            ' The excess (pdc) and individual (pdy) day counts are the base days minus incapacity
            ' days. For example, XX 15 with 2 DINCAP days gives 13.
            pdc = XX - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)

            pdy = XX - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)

            Dim cap_sin_incap_pdy As Integer = XX - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)
            ' The IVT and CVT day counts also drop non-incapacity absences. For example, XX 15
            ' with 2 incapacity days and 1 other absence gives 12.
            Dim cap_sin_incap_pdc As Integer = XX - FORCENOINCAPO - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)
            Dim cap_sin_incap_cv As Integer = XX - FORCENOINCAPO - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)


            ' Day counts go negative when incapacities or absences exceed XX; they are clamped to
            ' zero so no part becomes negative through its days.
            pdc = IIf(pdc < 0, 0, pdc)

            pdy = IIf(pdy < 0, 0, pdy)
            cap_sin_incap_pdy = IIf(cap_sin_incap_pdy < 0, 0, cap_sin_incap_pdy)
            cap_sin_incap_pdc = IIf(cap_sin_incap_pdc < 0, 0, cap_sin_incap_pdc)

            cap_sin_incap_cv = IIf(cap_sin_incap_cv < 0, 0, cap_sin_incap_cv)

            ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or zero if none is
            ' set. Only a Cap1 capture is also added to DNOM's total, and a captured 52 leaves 52A
            ' as it is.
            If c52.Capturado Then
                If c52.Cap1 Then
                    c52.Total = c52.Cap1
                    mCONCEPTOS("DNOM").Total += c52.Cap1
                ElseIf c52.Cap2 Then
                    c52.Total = c52.Cap2
                ElseIf c52.Cap3 Then
                    c52.Total = c52.Cap3
                Else
                    c52.Total = 0
                End If
            Else
                ' Workers whose daily salary is below this fixed multiple of the DF minimum wage
                ' get a zero 52, whatever AplicaUma says. In that case 52A is not written here.
                If mT.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mC("52").Total = 0

                Else
                    Dim d_Aguinaldo As Double
                    Dim d_Vacaciones As Double

                    Dim Sua As Double

                    Dim cot_cuota_patronal As Double
                    Dim cot_indiv As Double
                    Dim cot_ret_patronal As Double
                    Dim cot_ivt As Double
                    Dim cot_cvt As Double

                    d_Vacaciones = (mC("DVAC").Total * mC("21").Total + mC("30").Total) / 365
                    d_Aguinaldo = (mC("10").Total + mC("19").Total + mC("18").Total + mC("17").Total + mC("45").Total) / XX

                    ' Every part below is based on the integrated salary, not the daily salary.
                    Sua = mT.SueldoIntegrado

                    Dim dr() As DataRow
                    ' The newest rate row dated up to the period's final date supplies every
                    ' percentage. If no row qualifies, all rates stay zero and every part of the
                    ' computed 52 comes out zero.
                    dr = dbPORCIMSS.Select("FECHA<=#" & mPERIODO.FechaFinal.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
                    ' A null rate column counts as zero, which removes that part from the sum.
                    ' ivst and cvst are wage multiples that cap the IVT and CVT bases.
                    If dr.Length > 0 Then
                        Dim r As DataRow = dr(0)
                        cpt = IIf(Not IsDBNull(r("cpt")), r("cpt"), 0)
                        pdt = IIf(Not IsDBNull(r("pdt")), r("pdt"), 0)
                        crpt = IIf(Not IsDBNull(r("crpt")), r("crpt"), 0)
                        ivt = IIf(Not IsDBNull(r("ivt")), r("ivt"), 0)
                        cvt = IIf(Not IsDBNull(r("cvt")), r("cvt"), 0)
                        cvst = IIf(Not IsDBNull(r("cvst")), r("cvst"), 0)
                        ivst = IIf(Not IsDBNull(r("ivst")), r("ivst"), 0)
                    End If


                    ' Only the integrated salary above three reference wages is charged. For
                    ' example, Sua 500, mSMG 100, cpt 20 and pdc 13 give (500 - 300) * 0.20 * 13 =
                    ' 520. A salary below three wages is clamped to zero.
                    cot_cuota_patronal = (Sua - mSMG * 3) * (cpt / 100) * pdc
                    If cot_cuota_patronal < 0 Then
                        cot_cuota_patronal = 0
                    End If
                    ' The individual and retirement parts apply their rates to the whole
                    ' integrated salary over the incapacity-reduced days. For example, Sua 500,
                    ' pdt 1 and 13 days give 65.
                    cot_indiv = Sua * (pdt / 100) * pdy
                    cot_ret_patronal = Sua * (crpt / 100) * cap_sin_incap_pdy

                    ' The IVT base is capped at ivst reference wages. With mSMG 100 and ivst 25, a
                    ' Sua of 3000 is charged on 2500, while a Sua of 2000 is charged on itself.
                    If mT.SueldoIntegrado >= (ivst * mSMG) Then
                        cot_ivt = mSMG * ivst * (ivt / 100) * cap_sin_incap_pdc
                    Else
                        cot_ivt = mT.SueldoIntegrado * (ivt / 100) * cap_sin_incap_pdc
                    End If

                    ' CVT follows the same capped rule, using cvst and cvt over the same
                    ' absence-reduced day count as IVT.
                    If mT.SueldoIntegrado >= (cvst * mSMG) Then
                        cot_cvt = mSMG * cvst * (cvt / 100) * cap_sin_incap_cv
                    Else
                        cot_cvt = mT.SueldoIntegrado * (cvt / 100) * cap_sin_incap_cv
                    End If


                    If cot_cuota_patronal < 0 Then
                        cot_cuota_patronal = 0
                    End If
                    ' 52 is the sum of the five parts. 52A receives only the IVT plus CVT share
                    ' and overwrites any earlier 52A total.
                    mC("52").Total = cot_cuota_patronal + cot_indiv + cot_ret_patronal + cot_ivt + cot_cvt
                    mC("52A").Total = cot_ivt + cot_cvt
                End If

            End If
        Catch ex As Exception
            ' An error, such as a missing concept code or rate column, is only shown to the user.
            ' Totals written before the failure stay in the collection.
            System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 52A to Cap1 when captured; otherwise it keeps the total already present, which is the
    ''' IVT plus CVT share if d_52_Imss ran first. Exento and Gravado are always reset to zero.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            If mC("52A").Capturado Then
                mC("52A").Total = mC("52A").Cap1
            End If
            mC("52A").Exento = 0
            mC("52A").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total becomes Cap1 only when 52D is captured and is otherwise left as is; Exento and Gravado
    ''' are always reset to zero.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            If mC("52D").Capturado Then
                mC("52D").Total = mC("52D").Cap1
            End If
            mC("52D").Exento = 0
            mC("52D").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. A captured 53 writes Cap1 into both; otherwise 53 copies
    ''' 45's total, so 45 must already be computed.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            If mC("53").Capturado Then
                mC("53").Total = mC("53").Cap1
                mC("45").Total = mC("53").Cap1
            Else
                mC("53").Total = mC("45").Total
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as 52D: Cap1 when captured, otherwise unchanged, with Exento and Gravado always
    ''' zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            If mC("53A").Capturado Then
                mC("53A").Total = mC("53A").Cap1
            End If
            mC("53A").Exento = 0
            mC("53A").Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 53B is set, to Cap1; its exempt and taxed amounts are not touched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            If mC("53B").Capturado Then
                mC("53B").Total = mC("53B").Cap1
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only pattern as 53B, applied to 53C.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            If mC("53C").Capturado Then
                mC("53C").Total = mC("53C").Cap1
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mT As CLS_TRABAJADORc
            Dim mP As CLS_PERIODO

            mC = mCONCEPTOS
            mT = mTRABAJADOR
            mP = mPERIODO

            If mC("53D").Capturado Then
                mC("53D").Total = mC("53D").Cap1
            ElseIf mT.ClaveCompania.Trim = "002" And _
                    mP.IsMesFin And (mT.TipoFactor.Trim = "SPA" Or mT.TipoFactor.Trim = "SNA" Or mT.TipoFactor.Trim = "SMB") Then
                ' For company "002" at month end with TipoFactor SPA, SNA or SMB, 53D is a
                ' thousandth of 53's total (4000 gives 4), so 53 must be computed first. Other
                ' uncaptured workers keep their previous 53D.
                mC("53D").Total = mC("53").Total * 0.001
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes the same amount into both 54 and 54A: the captured Cap1, or else concept 42's total.
    ''' mSALDOS and mANUALES are not read.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mP As CLS_PERIODO

            mC = mCONCEPTOS
            mP = mPERIODO
            If mC("54").Capturado Then
                ' A captured 54 whose Cap1 is zero leaves both 54 and 54A unchanged.
                If mC("54").Cap1 Then
                    mC("54").Total = mC("54").Cap1
                    mC("54A").Total = mC("54").Cap1
                End If
            Else
                mC("54").Total = mC("42").Total
                mC("54A").Total = mC("42").Total
                ' Payroll type 6 carries no 54 or 54A, even when 42 has a total.
                If mP.TipoNomina = 6 Then
                    mC("54").Total = 0
                    mC("54A").Total = 0
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 54D is set, to Cap1; otherwise the total stays as it was.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            If mC("54D").Capturado Then
                mC("54D").Total = mC("54D").Cap1
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mT As CLS_TRABAJADORc
            Dim mC As CLS_COLLECTION_CONCEPTOS
            Dim mP As CLS_PERIODO

            mT = mTRABAJADOR
            mC = mCONCEPTOS
            mP = mPERIODO
            If mC("55").Capturado Then
                mC("55").Total = mC("55").Cap1
            Else
                'Pension Alimenticia Definitiva
                Dim Deducible As Double
                ' 51, 51B and 51C are summed into one deductible amount, while 51A and 52 are
                ' passed separately, so all of these must be computed before this runs.
                Deducible = mC("51").Total + mC("51B").Total + mC("51C").Total
                mT.LoadKardexBasico()

                ' The amount comes entirely from CLS_CONCEPTO.CalculaPensionAlimenticia. It
                ' receives the worker, payroll type and period keys, PERC, the deductible sum,
                ' 51A, 52, six zero arguments and NOGR.
                mC("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mT.ClaveCompania, mT.Clave, mP.TipoNomina, mP.Clave, _
                                                   mC("PERC").Total, _
                                                   Deducible, _
                                                   mC("51A").Total, _
                                                   mC("52").Total, _
                                                   0, 0, 0, 0, 0, 0, mC("NOGR").Total)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 56 as a daily charge times a day count sd, with the charge chosen by
    ''' TipoCredito. mANUALES, mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim c56 As CLS_CONCEPTO
            Dim mP As CLS_PERIODO
            Dim mT As CLS_TRABAJADORc

            Dim sd As Double
            Dim SMD_proporcion As Double
            Dim mDiasDelMes As Double

            Dim SalarioMinimoGrl As Double
            Dim strWHERE As String
            Dim Dias_Reales As Integer

            Dim modifica_porc_cred_bim As Double


            mP = mPERIODO
            mT = mTRABAJADOR
            ' Month length used by the fixed-amount credit: category C workers use 30 days, others
            ' the real length of the starting month.
            mDiasDelMes = IIf(mT.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month))

            Dim fternmbmes As Integer = 0

            'revisar trabajadores quincenales pasan a mensual
            If Date.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") _
                And mPERIODO.IsMesFin And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                ' Adds the 31st day under the same conditions as d_52_Imss, except that no
                ' operation type is checked here.
                fternmbmes = 1
            End If


            'nota la siguiente validacion esta unicamente 
            'para manejarlo de manera de mas no multpilica x 30 x 2 /1 y divide entre 30 
            c56 = mCONCEPTOS("56")

            ' A captured 56 takes the first nonzero of Cap1, Cap2 and Cap3, or zero if none is
            ' set.
            If c56.Capturado Then
                If c56.Cap1 Then
                    c56.Total = c56.Cap1

                ElseIf c56.Cap2 Then
                    c56.Total = c56.Cap2

                ElseIf c56.Cap3 Then
                    c56.Total = c56.Cap3

                Else
                    c56.Total = 0
                End If
            Else


                ' Tipo_mov_infonavit 1 forces a zero 56. Credit types other than 1 to 4 leave 56
                ' unchanged.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional credits start from DiasCalculoInfonavit. They subtract
                            ' one day per gdtFALTAS row of type F, O, P, R or S and per
                            ' gdtINCAPACIDADES row of type I, M or T dated from the credit start
                            ' to the period end, floored at zero.
                            sd = mTRABAJADOR.DiasCalculoInfonavit
                            ' Apostrophes in the worker key are doubled so the DataTable filter's
                            ' string literal stays valid.
                            strWHERE = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "')" _
                                       & " and (fha194>='" & Format(mT.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "')" _
                                       & " and (tipo IN ('F','O','P','R','S'))"
                            Dim dr() As DataRow
                            dr = gdtFALTAS.Select(strWHERE)
                            Dias_Reales = dr.Length
                            strWHERE = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim.Replace("'", "''") & "')" _
                                       & " and (FECHA>='" & Format(mT.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "')" _
                                       & " and (tipo in ('I','M','T'))"


                            dr = gdtINCAPACIDADES.Select(strWHERE)
                            Dias_Reales = Dias_Reales + dr.Length

                            sd = sd - Dias_Reales
                            sd = IIf(sd <= 0, 0, sd)
                        Else
                            ' Otherwise sd is the sum of DNOM, DVAC, DIASC, DPEND and SEPD for
                            ' this period, plus the 31st day when flagged.
                            sd = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            sd = sd + fternmbmes
                        End If


                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            'Factor de Infonavit
                            If mT.FechaOtorgamiento <= CDate("30/1/1998") Then
                                SalarioMinimoGrl = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                SMD_proporcion = mTRABAJADOR.SueldoIntegrado / SalarioMinimoGrl

                                'comparar sd para obtener el .porc credito bimensual

                                Dim x() As DataRow
                                ' The matching row has Rango_inferior below the ratio and
                                ' Rango_superior at or above it. ValorCredito 20, 25 or 30 selects
                                ' that column, and any other value is used as is. If no row
                                ' matches, the percentage stays zero, so 56 becomes zero.
                                x = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SMD_proporcion & " AND Rango_superior >= " & SMD_proporcion)
                                If x.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        modifica_porc_cred_bim = x(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        modifica_porc_cred_bim = x(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        modifica_porc_cred_bim = x(0)("30%")
                                    Else
                                        modifica_porc_cred_bim = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                modifica_porc_cred_bim = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, a percentage of 20, integrated salary 400 and sd 15
                            ' give 20 * 400 * 15 / 100 = 1200.
                            c56.Total = modifica_porc_cred_bim * (mTRABAJADOR.SueldoIntegrado * sd) / 100
                            Dim sd_factor As Double = mTRABAJADOR.SueldoIntegrado
                            Dim sd_factor1 As Double = modifica_porc_cred_bim / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount is prorated per day. For example,
                            ' ValorCredito 3000 over a 30-day month with sd 15 gives 1500.
                            c56.Total = ((mTRABAJADOR.ValorCredito / mDiasDelMes) * sd)
                            Dim SD_X30 As Double = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' ValorCredito is multiplied by FactorSubcidio, or by the reference
                            ' wage when that factor is not positive. The product is doubled and
                            ' spread over the period's Dias_Bim days. For example, 100 * 20 * 2 /
                            ' 61 * 15 ≈ 983.61.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim fac = gPARAMS02.FactorSubcidio
                                c56.Total = (fac * mTRABAJADOR.ValorCredito * 2 / mP.Dias_Bim) * sd
                                Dim sd_proporcion_dias As Double = CDbl(fac * mTRABAJADOR.ValorCredito) / 30
                            Else
                                SalarioMinimoGrl = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                c56.Total = (((SalarioMinimoGrl * mTRABAJADOR.ValorCredito) * 2) / mP.Dias_Bim) * sd
                                Dim SD_X301 As Double = (SalarioMinimoGrl * mTRABAJADOR.ValorCredito) / 30
                            End If

                        End If


                    End If
                Else
                    c56.Total = 0
                End If

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured 56B is set, to Cap1; otherwise the total stays as it was.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            If mC("56B").Capturado Then
                mC("56B").Total = mC("56B").Cap1
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike the other methods, 56A ignores Capturado. The first nonzero of Cap1, Cap2 and Cap3
    ''' becomes the total, and when all three are zero the total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS
            mC = mCONCEPTOS
            If mC("56A").Cap1 Then
                mC("56A").Total = mC("56A").Cap1
            ElseIf mC("56A").Cap2 Then
                mC("56A").Total = mC("56A").Cap2
            ElseIf mC("56A").Cap3 Then
                mC("56A").Total = mC("56A").Cap3
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

End Class
