' Calculates payroll deduction concepts 52 through 61 by reading and writing the Total of entries
' in a concepts collection keyed by concept code. Most methods share one pattern: a captured
' concept takes its value from Cap1, Cap2 or Cap3, and an uncaptured one derives a value from
' other concepts' totals, worker fields, gPARAMS02 parameters and DataTable lookups. Several
' results read totals written by other concept methods: 53 reads 45, 54 reads 42, 55 reads 51, 51A
' and 52, and 56B reads 56. The caller must therefore run them in an order where those totals are
' already set. Exceptions are caught and shown in a message box, and totals assigned before the
' failure stay in the collection; only d_56 rethrows.
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT_2015
Imports System.Runtime.InteropServices
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

    '/////////////////////////////////////
    '/... DEDUCCIONES Y OBLIGACIONES ...//
    '/////////////////////////////////////

    Public Function d_52_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR

            ' The base is UMA_Diario when concept 52 has AplicaUma set to "SI", otherwise
            ' SalarioMinimoDf. It is used as the threshold in the first term and as the unit of
            ' the two salary ceilings below.
            Dim mValorUMA As Double = IIf(mCOLECCION("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mValorSM As Double = IIf(mCOLECCION("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mTotalDias As Int32

            '****************************************************
            '*** Se calculan los días trabajados. ***************
            '****************************************************

            If mCOLECCION("50").Capturado Then
                ' When concept 50 was captured, the day count is DiasTrabajados less the DIAS and
                ' DPXP totals. For example, 15 - (2 + 1) = 12.
                mTotalDias = mTRABAJADOR.DiasTrabajados - (mCOLECCION("DIAS").Total + mCOLECCION("DPXP").Total)

            Else
                ' When concept 50 was not captured, the DVIG total is used as the day count.
                mTotalDias = mCOLECCION("DVIG").Total

            End If

            ' These rates are filled from the newest applicable IMSS percentages row. If no row
            ' qualifies they stay 0, and all five terms of the computed total become 0.
            Dim mCPT As Double   'Cuota patronal IMSS. 
            Dim mPDT As Double	'Prima Riesgo de Trabajo. 
            Dim mCRPT As Double	'Cuota Retiro del Patron. 
            Dim mIVT As Double	'Invalidez, vejez y cesantia. 
            Dim mCVT As Double	'Cuota Vigente patronal.
            Dim mCVST As Integer 'Salario Tope vigente patronal.  
            Dim mIVST As Integer 'Salario Tope


            ' For a captured concept the first nonzero of Cap1, Cap2, Cap3 wins. If all three are
            ' zero, the Total keeps whatever value it already had.
            If mCOLECCION("52").Capturado Then
                '***************************************************************************
                '***** Si el concepto esta capturado no hay que calcular nada.
                '***************************************************************************
                If (mCOLECCION("52").Cap1 <> 0) Then
                    mCOLECCION("52").Total = mCOLECCION("52").Cap1
                ElseIf (mCOLECCION("52").Cap2 <> 0) Then
                    mCOLECCION("52").Total = mCOLECCION("52").Cap2
                ElseIf (mCOLECCION("52").Cap3 <> 0) Then
                    mCOLECCION("52").Total = mCOLECCION("52").Cap3
                End If


            Else

                '***************************************************************************
                '***** Si trabajador tiene un salario minimo el factor integrable= 0
                '***************************************************************************

                If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                    ' Only the computed branch resets 52A, so on this path 52A keeps its previous
                    ' value.
                    mCOLECCION("52").Total = 0
                Else

                    Dim Mant As Double

                    Mant = (mCOLECCION("DIAS").Total * mCOLECCION("21").Total + (mCOLECCION("30").Total)) / 365

                    Dim Cinco As Double 'Vacaciones

                    Cinco = (mCOLECCION("10").Total + mCOLECCION("19").Total + mCOLECCION("18").Total + mCOLECCION("17").Total + mCOLECCION("45").Total) / mTRABAJADOR.DiasTrabajados

                    ' SueldoIntegrado is the salary base for the first three terms; the two capped
                    ' terms read it again from the worker.
                    Dim mSDI As Double = mTRABAJADOR.SueldoIntegrado

                    Dim mdtIMSS() As DataRow

                    '**************************************************************************
                    '**** Se buscan los porcentajes del IMSS en el rango de fechas
                    '**************************************************************************
                    mdtIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    ' The table filter keeps rows whose FECHA is not after the current moment and
                    ' sorts them newest first. Now is concatenated into the filter as text, so the
                    ' comparison depends on the current culture's date format.
                    If mdtIMSS.Length > 0 Then

                        Dim mdtFilaIMSS As DataRow

                        ' Because of the FECHA DESC sort, row 0 is the most recent rate set in
                        ' force.
                        mdtFilaIMSS = mdtIMSS(0)
                        ' DBNull columns become 0, so a missing rate adds nothing to its term.
                        ' cvst and ivst land in Integer variables, so a fractional multiple is
                        ' rounded to a whole number.
                        mCPT = IIf(Not (IsDBNull(mdtFilaIMSS("cpt"))), mdtFilaIMSS("cpt"), 0)
                        mPDT = IIf(Not (IsDBNull(mdtFilaIMSS("pdt"))), mdtFilaIMSS("pdt"), 0)
                        mCRPT = IIf(Not (IsDBNull(mdtFilaIMSS("crpt"))), mdtFilaIMSS("crpt"), 0)
                        mIVT = IIf(Not (IsDBNull(mdtFilaIMSS("ivt"))), mdtFilaIMSS("ivt"), 0)
                        mCVT = IIf(Not (IsDBNull(mdtFilaIMSS("cvt"))), mdtFilaIMSS("cvt"), 0)
                        mCVST = IIf(Not (IsDBNull(mdtFilaIMSS("cvst"))), mdtFilaIMSS("cvst"), 0)
                        mIVST = IIf(Not (IsDBNull(mdtFilaIMSS("ivst"))), mdtFilaIMSS("ivst"), 0)

                    End If

                    '**************************************************************************
                    '*** Se sacan los días tabajados, vacaciones, incapacidades 
                    '*** y dias de ausentismo.
                    '**************************************************************************

                    Dim dias_trab As Int32 = mTotalDias + mCOLECCION("DPEND").Total + mCOLECCION("DIAS").Total + mCOLECCION("DPXP").Total
                    ' Absence days (DAUS) are added to dias_trab only in the first three terms;
                    ' the two capped terms multiply by dias_trab alone.
                    Dim dias_aus As Int32 = mCOLECCION("DAUS").Total
                    Dim dias_incap As Int32 = mCOLECCION("DINCAP").Total

                    Dim CyPD As Double 'Cesantia y vejez patrom.
                    Dim CPT As Double 'cuota patronal
                    Dim InyV As Double 'Laborales
                    Dim GyMSE As Double  'Gasto medio
                    Dim GyMSEE As Double 'Gasto medio excendente

                    ' Only the part of SDI above three times the base is charged at the cpt rate.
                    ' For example, SDI 400, base 100, rate 1.1 and 14 days give (400 - 300) *
                    ' 0.011 * 14 = 15.4. A salary below the threshold gives a negative value,
                    ' which the next line clamps to 0.
                    CyPD = (mSDI - mValorUMA * 3) * (mCPT / 100) * (dias_trab + dias_aus)

                    If CyPD < 0 Then CyPD = 0

                    ' The full SDI is charged at the pdt rate over worked plus absent days, with
                    ' no ceiling.
                    CPT = (mSDI) * (mPDT / 100) * (dias_trab + dias_aus)

                    ' The full SDI is charged at the crpt rate over the same days, with no
                    ' ceiling.
                    InyV = (mSDI) * (mCRPT / 100) * (dias_trab + dias_aus)

                    ' The salary is capped at ivst times the base. With a base of 100, ivst 25 and
                    ' a SueldoIntegrado of 3000, the cap 2500 is charged at the ivt rate; a salary
                    ' below 2500 is charged as is.
                    If mTRABAJADOR.SueldoIntegrado >= (mIVST * mValorUMA) Then
                        GyMSE = mValorUMA * mIVST * (mIVT / 100) * dias_trab
                    Else
                        GyMSE = mTRABAJADOR.SueldoIntegrado * (mIVT / 100) * dias_trab
                    End If

                    ' The same ceiling rule applies with the cvst multiple and the cvt rate.
                    If mTRABAJADOR.SueldoIntegrado >= (mCVST * mValorUMA) Then
                        GyMSEE = (mValorUMA * mCVST) * (mCVT / 100) * dias_trab
                    Else
                        GyMSEE = mTRABAJADOR.SueldoIntegrado * (mCVT / 100) * dias_trab
                    End If

                    If CyPD < 0 Then CyPD = 0

                    ' The deduction is the sum of the five terms, and 52A is reset to 0 alongside
                    ' it.
                    mCOLECCION("52").Total = CyPD + CPT + InyV + GyMSE + GyMSEE
                    mCOLECCION("52A").Total = 0

                End If

            End If

        Catch ex As Exception
            ' After the message, concept 52 keeps whatever Total it had before the failing step.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured nonzero Cap1 is written to both 53 and 45, so the two stay equal. A captured zero
    ''' leaves both untouched. An uncaptured 53 copies 45's Total, so 45 must be computed before
    ''' this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLECCION("53").Capturado Then
                If (mCOLECCION("53").Cap1 <> 0) Then
                    mCOLECCION("53").Total = mCOLECCION("53").Cap1
                    mCOLECCION("45").Total = mCOLECCION("53").Cap1
                End If
            Else
                mCOLECCION("53").Total = mCOLECCION("45").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Mirrors d_53 for the pair 53A and 45A: a captured nonzero Cap1 goes to both, and otherwise
    ''' 53A copies 45A.
    ''' </summary>
    Public Function d_53A_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLECCION("53A").Capturado Then
                If (mCOLECCION("53A").Cap1 <> 0) Then
                    mCOLECCION("53A").Total = mCOLECCION("53A").Cap1
                    mCOLECCION("45A").Total = mCOLECCION("53A").Cap1
                End If
            Else
                mCOLECCION("53A").Total = mCOLECCION("45A").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53A_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured nonzero Cap1 sets both 54 and 54A. An uncaptured 54 copies concept 42's Total
    ''' into both 54 and 54A, so 42 must be computed first.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLECCION("54").Capturado Then
                If (mCOLECCION("54").Cap1 <> 0) Then
                    mCOLECCION("54").Total = mCOLECCION("54").Cap1
                    mCOLECCION("54A").Total = mCOLECCION("54").Cap1
                End If
            Else
                mCOLECCION("54").Total = mCOLECCION("42").Total
                mCOLECCION("54A").Total = mCOLECCION("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' A captured concept takes Cap1 even when it is zero, with no fallback to Cap2 or Cap3.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOc As CLS_PERIODO = mPERIODO

            If mCOLECCION("55").Capturado Then
                mCOLECCION("55").Total = mCOLECCION("55").Cap1

            Else
                mTRABAJADORc.LoadKardexBasico()

                ' The call receives company, worker, payroll type and period keys plus the PERC,
                ' 51, 51A, 52 and NOGR totals, with six zero arguments in between. The 51, 51A and
                ' 52 totals must already hold this period's values.
                mCOLECCION("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADORc.ClaveCompania,
                                                                                mTRABAJADORc.Clave,
                                                                                mPERIODOc.TipoNomina,
                                                                                mPERIODOc.Clave,
                                                                                mCOLECCION("PERC").Total,
                                                                                mCOLECCION("51").Total,
                                                                                mCOLECCION("51A").Total,
                                                                                mCOLECCION("52").Total,
                                                                                0,
                                                                                0,
                                                                                0,
                                                                                0,
                                                                                0,
                                                                                0,
                                                                                mCOLECCION("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_56_CREDITO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mdtFILAS() As DataRow
        Dim mCRITERIO As String

        Try
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim mTotalDias As Int32 = mPERIODOc.Dias
            ' The number of days in the start month of the period is the divisor for TipoCredito
            ' 2. For example, a period starting in February of a non-leap year gives 28, so a
            ' ValorCredito of 560 yields 20 per day.
            Dim mTotAusBim As Double = DateTime.DaysInMonth(mPERIODOc.FechaInicial.Year, mPERIODOc.FechaInicial.Month)
            ' Every formula below adds DPEND, DIAS and DPXP back to mDiasNoTrab, so the multiplier
            ' equals DiasTrabajados plus DPEND. For example, DiasTrabajados 15, DIAS 2, DPXP 1 and
            ' DPEND 0 give 12 + 0 + 2 + 1 = 15.
            Dim mDiasNoTrab As Double

            '****************************************************
            '*** Se calculan los días trabajados. ***************
            '****************************************************

            mDiasNoTrab = mTRABAJADOR.DiasTrabajados - (mCOLECCION("DIAS").Total + mCOLECCION("DPXP").Total)


            ' A captured concept takes Cap1. Otherwise it is computed unless Tipo_mov_infonavit is
            ' 1, which gives 0. A TipoCredito outside 1 to 4 leaves the Total unchanged.
            If mCOLECCION("56").Capturado Then
                mCOLECCION("56").Total = mCOLECCION("56").Cap1
            ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                ' Selects rows for this worker whose fha194 date falls within the period's cut
                ' dates and whose tipo is F, S, P or X. The dates are embedded in the filter as
                ' dd/MM/yyyy text.
                mCRITERIO = "(cve146='" & mTRABAJADORc.Clave & "') and " &
                "(fha194>='" & Format(mPERIODOc.FechaCorteInicial, "dd/MM/yyyy") &
                "' and fha194<='" & Format(mPERIODOc.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"

                mdtFILAS = MOD_TABLAS.gdtFALTAS.Select(mCRITERIO)

                Dim mFaltas As Int32 = mdtFILAS.Length


                mCRITERIO = "(CLAVE_TRABAJADOR = '" & mTRABAJADORc.Clave & "') and " &
                "(fecha>='" & Format(mPERIODOc.FechaCorteInicial, "dd/MM/yyyy") &
                "' and fecha<='" & Format(mPERIODOc.FechaCorteFinal, "dd/MM/yyyy") & "')"

                ' Selects this worker's incapacity rows whose fecha falls within the same cut-date
                ' range.
                mdtFILAS = gdtINCAPACIDADES.Select(mCRITERIO)

                Dim mIncap As Int32 = mdtFILAS.Length

                '**********************************************************************************
                '* Si el trabajador trae movimiento de prestamo de infonavit, solo pagamos la prima
                '**********************************************************************************

                Dim mPrestamoInfonavit As Boolean = (mTRABAJADORc.UltimoMovimiento = "A" Or mTRABAJADORc.UltimoMovimiento = "R") And
                ((mTRABAJADORc.FechaUltimoMov >= mPERIODOc.FechaInicial) And (mTRABAJADORc.FechaUltimoMov <= mPERIODOc.FechaFinal))


                '***************************************************************************************
                '**** Si el trabajador tiene pendiente un movimiento de prestamo de infonavit
                '**** se le pagará la póliza de seguro de la vivienda cuando se de de alta su crédito.
                '***************************************************************************************


                If (mTRABAJADORc.TipoCredito = 1) Or (mTRABAJADORc.TipoCredito = 4) Then
                    'Inicio Modif 2016-10-20
                    'Se agrego que si el crédito es anterior al 30/01/1998 la deducción sea sobre 
                    'la base del UMA y el factor de descuento a la tabla ya le viene incluida
                    'la deducción y no debemos multiplicarlo por el sueldo integrado.
                    If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                        ' Credits granted on or before 30/1/1998 take a percentage from
                        ' gdtDESCUENTOsINFONAVIT instead of using ValorCredito directly. CDate
                        ' parses that literal using the current culture.
                        Dim mSMGDF_UMA As Double
                        Dim mVeces_SMGDF_UMA As Double
                        Dim mdtMVSMGDF() As DataRow
                        'Comienzo Modif 2016-10-25
                        'Se modifico para que se tomara en cuenta tambien lo seleccionado en el concepto
                        mSMGDF_UMA = IIf(mCOLECCION("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The salary is expressed as a multiple of the chosen base; for example,
                        ' 450 / 150 = 3.
                        mVeces_SMGDF_UMA = mTRABAJADOR.SueldoIntegrado / mSMGDF_UMA

                        Dim mFOVISSSTE As Double = 0
                        'Comienzo Modif 2016-10-20
                        mdtMVSMGDF = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mVeces_SMGDF_UMA & " AND Rango_superior >= " & mVeces_SMGDF_UMA)

                        ' The matching row satisfies Rango_inferior < multiple <= Rango_superior.
                        ' A ValorCredito of 20, 25 or 30 picks the column of that name, and any
                        ' other value is used directly as the percentage. With no matching row the
                        ' factor stays 0 and the deduction is 0.
                        If (mdtMVSMGDF.Length > 0) Then
                            If mTRABAJADOR.ValorCredito = 20 Then
                                mFOVISSSTE = mdtMVSMGDF(0).Item("20%")
                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                mFOVISSSTE = mdtMVSMGDF(0).Item("25%")
                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                mFOVISSSTE = mdtMVSMGDF(0).Item("30%")
                            Else
                                mFOVISSSTE = mTRABAJADOR.ValorCredito
                            End If
                        End If
                        ' The factor is a percentage of SueldoIntegrado over the days. For
                        ' example, 20 * (300 * 15) / 100 = 900.
                        mCOLECCION("56").Total = mFOVISSSTE * (mTRABAJADOR.SueldoIntegrado * (mDiasNoTrab + mCOLECCION("DPEND").Total + mCOLECCION("DIAS").Total + mCOLECCION("DPXP").Total)) / 100
                        'Fin Modif 2016-10-20
                    Else

                        ' For later credits, ValorCredito itself is the percentage applied to
                        ' SueldoIntegrado times the days.
                        mCOLECCION("56").Total = mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (mDiasNoTrab + mCOLECCION("DPEND").Total + mCOLECCION("DIAS").Total + mCOLECCION("DPXP").Total)) / 100

                    End If


                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                    'PESOS
                    mCOLECCION("56").Total = mTRABAJADOR.ValorCredito / mTotAusBim * (mDiasNoTrab + mCOLECCION("DPEND").Total + mCOLECCION("DIAS").Total + mCOLECCION("DPXP").Total)
                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                    'VSMGDF O UMA
                    Dim mFactorSyF As Double
                    Dim MValorSGMDF_UMA As Double
                    ' For TipoCredito 3, a positive FactorSubcidio replaces the UMA or
                    ' minimum-salary base. For example, factor 100, ValorCredito 30, Dias_Bim 60
                    ' and 15 days give 100 * 30 * 2 / 60 * 15 = 1500. Otherwise the same formula
                    ' uses the base chosen by concept 56's AplicaUma.
                    If gPARAMS02.FactorSubcidio > 0 Then
                        mFactorSyF = gPARAMS02.FactorSubcidio

                        mCOLECCION("56").Total = mFactorSyF * mTRABAJADOR.ValorCredito * 2 / mPERIODOc.Dias_Bim * (mDiasNoTrab + mCOLECCION("DPEND").Total + mCOLECCION("DIAS").Total + mCOLECCION("DPXP").Total)
                    Else
                        'Comienzo Modif 2016-12-12
                        'Se añadio de condicion para que el caso de que no se considere el factor SyF en los ajustes generales se tome en cuenta la UMA si es que
                        MValorSGMDF_UMA = IIf(mCOLECCION("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim mDiasBimestre As Double
                        'Comienzo Modif 2016-8-10
                        mDiasBimestre = DiasBimestre_(mPERIODOc.FechaInicial)

                        'Fin Modif 2016-8-10
                        mCOLECCION("56").Total = MValorSGMDF_UMA * mTRABAJADOR.ValorCredito * 2 / mPERIODOc.Dias_Bim * (mDiasNoTrab + mCOLECCION("DPEND").Total + mCOLECCION("DIAS").Total + mCOLECCION("DPXP").Total)
                        'Fin Modif 2016-12-12

                    End If


                End If


            Else
                mCOLECCION("56").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            ' After showing the message the exception is rethrown, so the caller sees this
            ' failure.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado check: the first nonzero of Cap1, Cap2, Cap3 wins, and with all three
    ''' zero the Total keeps its previous value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLECCION("56A").Cap1 <> 0 Then
                mCOLECCION("56A").Total = mCOLECCION("56A").Cap1
            ElseIf mCOLECCION("56A").Cap2 <> 0 Then
                mCOLECCION("56A").Total = mCOLECCION("56A").Cap2
            ElseIf mCOLECCION("56A").Cap3 <> 0 Then
                mCOLECCION("56A").Total = mCOLECCION("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56B is charged only when 56 has a nonzero Total, so d_56 must run first. A captured
    ''' 56B with all three captures zero falls through to Cap1, which gives 0.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPERIODOc As CLS_PERIODO = mPERIODO
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLECCION("56").Total <> 0 Then

                If (mCOLECCION("56B").Capturado) Then
                    If mCOLECCION("56B").Cap1 <> 0 Then
                        mCOLECCION("56B").Total = mCOLECCION("56B").Cap1
                    ElseIf mCOLECCION("56B").Cap2 <> 0 Then
                        mCOLECCION("56B").Total = mCOLECCION("56B").Cap2
                    ElseIf mCOLECCION("56B").Cap3 <> 0 Then
                        mCOLECCION("56B").Total = mCOLECCION("56B").Cap3
                    Else
                        mCOLECCION("56B").Total = mCOLECCION("56B").Cap1
                    End If
                ElseIf mPERIODOc.IsBimestreInicio And mCOLECCION("56").Total <> 0 Then
                    ' An uncaptured 56B takes the fixed PolizaSeguroInfonavit amount only in a
                    ' period flagged IsBimestreInicio; other periods give 0.
                    mCOLECCION("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                Else
                    mCOLECCION("56B").Total = 0
                End If

            Else
                mCOLECCION("56B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_57_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured concept takes Cap1 even when it is zero, so Cap2 and Cap3 are consulted
            ' only when 57 is not captured and Cap1 is zero. With all three zero the Total is
            ' unchanged.
            If mCOLECCION("57").Cap1 <> 0 Or mCOLECCION("57").Capturado Then
                mCOLECCION("57").Total = mCOLECCION("57").Cap1
            ElseIf mCOLECCION("57").Cap2 <> 0 Then
                mCOLECCION("57").Total = mCOLECCION("57").Cap2
            ElseIf mCOLECCION("57").Cap3 <> 0 Then
                mCOLECCION("57").Total = mCOLECCION("57").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1 or 0. Otherwise workers whose trimmed TipoTrabajador is SA or
    ''' SB get the fixed CuotaSindicalMonto, and other workers keep their previous Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLECCION("58").Capturado Then
                If mCOLECCION("58").Cap1 <> 0 Then
                    mCOLECCION("58").Total = mCOLECCION("58").Cap1
                Else
                    mCOLECCION("58").Total = 0
                End If
            ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                mCOLECCION("58").Total = gPARAMS02.CuotaSindicalMonto
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58A_CUOTA_INSCRIP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLECCION("58A").Capturado Then
                If Not (mCOLECCION("58A").Cap1 = 0) Then
                    mCOLECCION("58A").Total = mCOLECCION("58A").Cap1
                Else
                    mCOLECCION("58A").Total = 0
                End If

            ElseIf (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
     And ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or (mCOLECCION("DPEND").Total > 0)) Then

                ' The fixed InscripcionSindical amount applies only when all three conditions
                ' hold; otherwise the Total is left as it was.
                mCOLECCION("58A").Total = gPARAMS02.InscripcionSindical

            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    Public Function d_58B_CUOTA_SIND_EXT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("58B").Capturado Then
                If Not (mCOLECCION("58B").Cap1 = 0) Then
                    mCOLECCION("58B").Total = mCOLECCION("58B").Cap1
                Else
                    mCOLECCION("58B").Total = 0
                End If
            ElseIf Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                mCOLECCION("58B").Total = 2.5
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_SIND_EXT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_ALIMENTOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDiasTrabajados As Int32

            Dim mSMGDF_UMA As Double = IIf(mCOLECCION("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The threshold is 2.4 times the chosen base; for example, a base of 100 gives 240.
            Dim m20SMC As Double = (mSMGDF_UMA * 2) * 1.2

            If mCOLECCION("59").Capturado Then
                If mCOLECCION("59").Cap1 <> 0 Then
                    mCOLECCION("59").Total = mCOLECCION("59").Cap1
                Else
                    mCOLECCION("59").Total = 0
                End If
            Else
                ' Only workers whose SueldoDiario exceeds the threshold, and only when
                ' DescuentoComedor is on, are charged. Everyone else keeps the previous Total.
                If mTRABAJADORc.SueldoDiario > m20SMC Then
                    If gPARAMS02.DescuentoComedor Then

                        mDiasTrabajados = mCOLECCION("DVIG").Total + mCOLECCION("DPEND").Total
                        ' The charge is 20% of the base per day over DVIG plus DPEND days. For
                        ' example, 100 * 0.2 * 15 = 300.
                        mCOLECCION("59").Total = mSMGDF_UMA * 0.2 * mDiasTrabajados
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2, Cap3 becomes the Total, without a Capturado check; with all
    ''' three zero the previous value stays.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("60A").Cap1 <> 0 Then
                mCOLECCION("60A").Total = mCOLECCION("60A").Cap1
            ElseIf mCOLECCION("60A").Cap2 <> 0 Then
                mCOLECCION("60A").Total = mCOLECCION("60A").Cap2
            ElseIf mCOLECCION("60A").Cap3 <> 0 Then
                mCOLECCION("60A").Total = mCOLECCION("60A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as 60A: the first nonzero of Cap1, Cap2, Cap3 becomes the Total, and with
    ''' all three zero the previous value stays.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCOLECCION("60B").Cap1 <> 0 Then
                mCOLECCION("60B").Total = mCOLECCION("60B").Cap1
            ElseIf mCOLECCION("60B").Cap2 <> 0 Then
                mCOLECCION("60B").Total = mCOLECCION("60B").Cap2
            ElseIf mCOLECCION("60B").Cap3 <> 0 Then
                mCOLECCION("60B").Total = mCOLECCION("60B").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule: the first nonzero of Cap1, Cap2, Cap3 sets concept 61, and with all three
    ''' zero the Total is left unchanged.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCOLECCION As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCOLECCION("61").Cap1 <> 0 Then
                mCOLECCION("61").Total = mCOLECCION("61").Cap1
            ElseIf mCOLECCION("61").Cap2 <> 0 Then
                mCOLECCION("61").Total = mCOLECCION("61").Cap2
            ElseIf mCOLECCION("61").Cap3 <> 0 Then
                mCOLECCION("61").Total = mCOLECCION("61").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try

    End Function


End Class
