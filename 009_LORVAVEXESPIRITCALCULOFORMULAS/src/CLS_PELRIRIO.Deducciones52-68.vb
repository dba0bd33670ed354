' Computes payroll deduction concepts 52 through 68 for one worker and one period, writing each
' result mainly into the Total of the matching entry in the concept collection passed in. Each
' method follows the same pattern: when a concept is flagged Capturado, its entered Cap1 (or Cap2)
' value is used, and otherwise a formula combines worker data, period data, gPARAMS02 settings and
' global DataTables. Several formulas read totals of other concepts: IMSS reads the day concepts,
' pension reads 51, 51A-51C, 52, PERC and NOGR, fondo de ahorro copies 42, and seguro de vivienda
' depends on 56. Those concepts must therefore be computed before these methods run, including 52
' before 55 and 56 before 66. Every method catches any exception and shows it in a message box
' prefixed with a method label, keeping whatever totals were already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

#Region "Deducciones"


#Region "Fórmulas Captura"

#Region "Deducciones"

#Region "Seguro Social"

    '*************************************************************************
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes concept 52 as the sum of five parts, each a rate from the newest IMSS
        ' percentage row times a daily base times a day count, and stores the two capped parts
        ' separately in 52A. Day counts start from the period's day concepts, lose the DINCAP,
        ' DIASM and DIAST totals, and can gain one extra day at certain month ends.
        Dim oDeduccion As CLS_CONCEPTO
        Dim tDeducciones As Double, tTrabajador As Double, tPatron As Double
        Dim tSobreprecio As Double, tRiesgo As Double
        Dim Imss_Tope As Integer, Imss_Excedente As Integer
        Dim Imss_Porcentaje As Double
        Dim DiasPeriodo As Integer, Mes As Integer
        Dim Vacaciones As Double
        Dim ImssDiasDescuento As Double
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS
        Dim dr As DataRow()
        Dim dr0 As DataRow
        Dim SMDF As Double
        Dim vSEGURO_PATRONAl_ENF_MAT As Double
        Dim vSOBREPRECIO As Double
        Dim vPRIMAS_DE_RIESGO As Double
        Dim vPRESTACIONES_DE_EN_DINERO As Double
        Dim vGASTOS_MEDICOS_PENSIONADOS As Double
        Dim InterExc As Integer

        Dim DiasIMSS As Integer
        Dim DiasIMSSPERIODO As Integer
        Dim DiasCONTADOS As Integer
        Dim ImssDiasTope As Integer

        Dim EAIVC As Integer

        Try

            oCONCEPTOS = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oANUALES = mANUALES

            ' Considerando UMA
            SMDF = IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Imss_Porcentaje = IIf(oCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Dias is the number of calendar days in the month where the period starts (28 to 31);
            ' only the value 31 matters here, as one condition of the extra day below.
            Dim Dias As Integer
            Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DiasDescontarSalario As Integer
            DiasDescontarSalario = oANUALES("DAUS").AcumuladoMensual
            DiasDescontarSalario = DiasDescontarSalario - (oANUALES("DINCAP").AcumuladoMensual + _
                                                          oANUALES("DIASM").AcumuladoMensual + _
                                                          oANUALES("DIAST").AcumuladoMensual)

            'Restar (Vacaciones y Septimo dia)
            If Mes >= 7 Then
                'el segundo semestre se le descuenta los septimos de vacaciones
                DiasDescontarSalario = DiasDescontarSalario - 7
            Else
                DiasDescontarSalario = 0

            End If


            Dim DiasDescuentoPeriodo As Integer
            ' Period-level net absence: the DAUS total minus the DINCAP, DIASM and DIAST totals,
            ' e.g. DAUS 3 and DINCAP 1 give 2. It feeds ImssDiasTope and InterExc below.
            DiasDescuentoPeriodo = oCONCEPTOS("DAUS").Total
            DiasDescuentoPeriodo = DiasDescuentoPeriodo - (oCONCEPTOS("DINCAP").Total + _
                                                          oCONCEPTOS("DIASM").Total + _
                                                          oCONCEPTOS("DIAST").Total)


            Dim TOTALDIASDESCONTAR As Integer
            TOTALDIASDESCONTAR = DiasDescontarSalario + DiasDescuentoPeriodo
            TOTALDIASDESCONTAR = IIf(TOTALDIASDESCONTAR < 0, 0, TOTALDIASDESCONTAR)


            'DiasPeriodo = OBTIENE TODOS LOS DIAS DEL PERIODO
            '*********************************************************************************
            DiasPeriodo = (oCONCEPTOS("DVIG").Total + oCONCEPTOS("DPEND").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("SEPD").Total + oCONCEPTOS("DVAA").Total + oCONCEPTOS("SEPVA").Total)


            ' EAIVC becomes 1 only when the start month has 31 days, the period category starts
            ' with Q or M, the period is a month end, the worker's CategoriaFactor is "C" and
            ' gPARAMS02.PagoConfianza is set; adding it to DiasPeriodo puts that day into every
            ' IMSS day count below.
            EAIVC = 0
            'OBTIENE y COMPARA que el periodo SEA llega a 31 y = final de MES y en TODAS las CATEGORIAS tipo "C" para pasar la VARIABLE (EAIVC ) A 1)
            '***************************************************************************************************************************************
            If (Dias = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin) And (oTrabajador.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) Then
                EAIVC = 1
            End If


            oDeduccion = mCONCEPTOS("52")

            '**********************************************************************************
            DiasPeriodo = DiasPeriodo + EAIVC

            ' DiasIMSS, DiasIMSSPERIODO and DiasCONTADOS always hold the same value, DiasPeriodo
            ' minus the DINCAP, DIASM and DIAST totals, and each multiplies a different component
            ' (tPatron, tSobreprecio, tRiesgo). Example: 15 period days plus EAIVC 1, with DINCAP
            ' 2, gives 14.
            DiasIMSS = DiasPeriodo - (oCONCEPTOS("DINCAP").Total + _
                                                          oCONCEPTOS("DIASM").Total + _
                                                          oCONCEPTOS("DIAST").Total)
            DiasIMSSPERIODO = DiasPeriodo - (oCONCEPTOS("DINCAP").Total + _
                                                          oCONCEPTOS("DIASM").Total + _
                                                          oCONCEPTOS("DIAST").Total)
            DiasCONTADOS = DiasPeriodo - (oCONCEPTOS("DINCAP").Total + _
                                                          oCONCEPTOS("DIASM").Total + _
                                                          oCONCEPTOS("DIAST").Total)
            ' ImssDiasTope and InterExc are equal too. Because DiasDescuentoPeriodo already had
            ' DINCAP, DIASM and DIAST removed, those totals cancel and the result is DiasPeriodo
            ' minus the DAUS total: 15 days, DAUS 3, DINCAP 1 gives 15 - 2 - 1 = 12.
            ImssDiasTope = DiasPeriodo - DiasDescuentoPeriodo - (oCONCEPTOS("DINCAP").Total + _
                                                          oCONCEPTOS("DIASM").Total + _
                                                          oCONCEPTOS("DIAST").Total)
            InterExc = DiasPeriodo - DiasDescuentoPeriodo - (oCONCEPTOS("DINCAP").Total + _
                                                          oCONCEPTOS("DIASM").Total + _
                                                          oCONCEPTOS("DIAST").Total)

            ' Clamping at 0 covers periods with more deducted days than period days, so no
            ' component turns negative through its day factor.
            DiasIMSS = IIf(DiasIMSS < 0, 0, DiasIMSS)
            DiasIMSSPERIODO = IIf(DiasIMSSPERIODO < 0, 0, DiasIMSSPERIODO)
            DiasCONTADOS = IIf(DiasCONTADOS < 0, 0, DiasCONTADOS)
            ImssDiasTope = IIf(ImssDiasTope < 0, 0, ImssDiasTope)
            InterExc = IIf(InterExc < 0, 0, InterExc)


            '****************
            'Si capturado toma lo capturado
            If oDeduccion.Capturado Then
                ' A captured IMSS amount skips the whole formula; 52A is not written in this
                ' branch and keeps the value it already had.
                oDeduccion.Total = oDeduccion.Cap1
            Else

                'Si el sueldo diario es menor al salario minimo no se le calcula el IMSS
                If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    oCONCEPTOS("52").Total = 0
                Else   '*******************
                    Vacaciones = (oCONCEPTOS("DVAC").Total + oCONCEPTOS("DVAA").Total + oCONCEPTOS("SEPVA").Total) * oCONCEPTOS("21").Total + oCONCEPTOS("30").Total
                    Vacaciones = Vacaciones / 365
                    ImssDiasDescuento = oCONCEPTOS("10").Total + oCONCEPTOS("19").Total + oCONCEPTOS("18").Total + oCONCEPTOS("17").Total + oCONCEPTOS("45").Total
                    ImssDiasDescuento = ImssDiasDescuento / DiasPeriodo

                    Dim SueldoIntegrado As Double
                    ' The first three components use this copy; the capped components read
                    ' mTRABAJADOR.SueldoIntegrado directly, which is the same value.
                    SueldoIntegrado = mTRABAJADOR.SueldoIntegrado

                    '   TASAS DE APORTACION DE LEY
                    ' Y aqui busca las TASAS CUOTA PATRONAL que estan registradas en la tabla PORCENTAJESDEIMSS
                    dr = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    ' Rates come from the newest PORCENTAJESDEIMSS row dated on or before the period's end, and
                    ' a DBNull column reads as 0. With no row at all, every rate and both
                    ' multipliers stay 0. With Imss_Tope and Imss_Excedente at 0, the capped
                    ' branches below run with a zero base, so every component is 0.
                    If dr.Length > 0 Then
                        dr0 = dr(0)
                        vSEGURO_PATRONAl_ENF_MAT = IIf(Not IsDBNull(dr0!cpt), dr0!cpt, 0)
                        vSOBREPRECIO = IIf(Not IsDBNull(dr0!pdt), dr0!pdt, 0)
                        vPRIMAS_DE_RIESGO = IIf(Not IsDBNull(dr0!crpt), dr0!crpt, 0)
                        vPRESTACIONES_DE_EN_DINERO = IIf(Not IsDBNull(dr0!ivt), dr0!ivt, 0)
                        vGASTOS_MEDICOS_PENSIONADOS = IIf(Not IsDBNull(dr0!cvt), dr0!cvt, 0)
                        ' Imss_Tope and Imss_Excedente are Integers, so fractional cvst and ivst
                        ' values are rounded to whole multiples when assigned.
                        Imss_Tope = IIf(Not IsDBNull(dr0!cvst), dr0!cvst, 0)
                        Imss_Excedente = IIf(Not IsDBNull(dr0!ivst), dr0!ivst, 0)
                    End If


                    '   CALCULO DE LA PARTE PATRONAL QUE ES LA QUE SE LE COBRA AL TRABAJADOR
                    tPatron = (SueldoIntegrado - (SMDF * 3)) * (vSEGURO_PATRONAl_ENF_MAT / 100) * DiasIMSS
                    If tPatron < 0 Then tPatron = 0

                    ' tSobreprecio and tRiesgo apply their rates to the full integrated wage, with
                    ' no cap. Example: 500 × 0.5% × 15 days = 37.5.
                    tSobreprecio = SueldoIntegrado * (vSOBREPRECIO / 100) * DiasIMSSPERIODO
                    '   tRiesgo = Prima de riesgo que se encuentra en la tabla de porcentajes imss
                    tRiesgo = SueldoIntegrado * (vPRIMAS_DE_RIESGO / 100) * DiasCONTADOS

                    'CALCULO DE LOS TOPES SI EL SUELDO INTEGRADO SUPERA EL EXCEDENTE
                    If mTRABAJADOR.SueldoIntegrado >= Imss_Excedente * SMDF Then
                        tDeducciones = SMDF * Imss_Excedente * (vPRESTACIONES_DE_EN_DINERO / 100) * ImssDiasTope
                    Else
                        tDeducciones = mTRABAJADOR.SueldoIntegrado * (vPRESTACIONES_DE_EN_DINERO / 100) * ImssDiasTope
                    End If

                    'CALCULO DE LOS TOPES SI EL SUELDO INTEGRADO SUPERA EL TOPE
                    If mTRABAJADOR.SueldoIntegrado >= Imss_Tope * SMDF Then
                        tTrabajador = SMDF * Imss_Tope * (vGASTOS_MEDICOS_PENSIONADOS / 100) * InterExc
                    Else
                        tTrabajador = mTRABAJADOR.SueldoIntegrado * (vGASTOS_MEDICOS_PENSIONADOS / 100) * InterExc
                    End If

                    If tPatron < 0 Then tPatron = 0

                    ' 52 holds all five parts and 52A only the two capped ones, so 52 minus 52A
                    ' always equals tPatron + tSobreprecio + tRiesgo.
                    oCONCEPTOS("52").Total = tPatron + tSobreprecio + tRiesgo + tDeducciones + tTrabajador

                    oCONCEPTOS("52A").Total = tDeducciones + tTrabajador

                End If
            End If

        Catch ex As Exception
            ' The exception is shown and not rethrown, so if any step fails, 52 and 52A keep
            ' whatever they held at that moment.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Sindicato"

    ''' <summary>
    ''' Copies Cap1 into 53A's Total only when captured; otherwise Total stays as it was. Exento and
    ''' Gravado are set to 0 in both cases.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("53A").Capturado Then oCONCEPTOS("53A").Total = oCONCEPTOS("53A").Cap1
            oCONCEPTOS("53A").Exento = 0
            oCONCEPTOS("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Retiro/Ahorro/Prestamos/Pensión"

    ''' <summary>
    ''' When captured, 54 and 54A both take Cap1. Otherwise both copy concept 42's total, which must
    ''' already be computed, and load their balances from mSALDOS; a missing saldo entry leaves that
    ''' concept's Saldo unchanged. Balances are loaded only on the uncaptured path.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If (oCONCEPTOS("54").Capturado) Then
                oCONCEPTOS("54").Total = oCONCEPTOS("54").Cap1
                oCONCEPTOS("54A").Total = oCONCEPTOS("54").Cap1
            ElseIf oCONCEPTOS("54").Capturado Then
                oCONCEPTOS("54").Total = oCONCEPTOS("54").Cap1
                oCONCEPTOS("54A").Total = oCONCEPTOS("54").Cap1
            Else
                oCONCEPTOS("54").Total = oCONCEPTOS("42").Total
                oCONCEPTOS("54A").Total = oCONCEPTOS("42").Total
                If mSALDOS("54") IsNot Nothing Then oCONCEPTOS("54").Saldo = mSALDOS("54").Saldo
                If mSALDOS("54A") IsNot Nothing Then oCONCEPTOS("54A").Saldo = mSALDOS("54A").Saldo
            End If
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is used. Otherwise the fiscal amount is the sum of 51, 51B and 51C, and
    ''' it is passed, together with the PERC, 51A, 52 and NOGR totals, to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, with six positional arguments fixed at 0.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oTrabajador As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPeriodo As CLS_PERIODO

            oTrabajador = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPeriodo = mPERIODO


            If oCONCEPTOS("55").Capturado Then
                oCONCEPTOS("55").Total = oCONCEPTOS("55").Cap1
            Else
                Dim nFiscal As Double
                nFiscal = oCONCEPTOS("51").Total + oCONCEPTOS("51B").Total + oCONCEPTOS("51C").Total
                ' The worker's kardex data is loaded on every uncaptured run, before the shared
                ' pension calculation receives the worker's keys.
                oTrabajador.LoadKardexBasico()
                oCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(oTrabajador.ClaveCompania,
                                                                                oTrabajador.Clave,
                                                                                oPeriodo.TipoNomina,
                                                                                oPeriodo.Clave,
                                                                                oCONCEPTOS("PERC").Total,
                                                                                nFiscal,
                                                                                oCONCEPTOS("51A").Total,
                                                                                oCONCEPTOS("52").Total,
                                                                                0,
                                                                                0,
                                                                                0,
                                                                                0,
                                                                                0,
                                                                                0,
                                                                                oCONCEPTOS("NOGR").Total)

            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Créditos de INFONAVIT"

    '*****************************************************************************************************
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes concept 56 according to the worker's TipoCredito. Types 1 and 4 apply a
        ' percentage to the integrated wage, type 2 divides ValorCredito by the days of the month,
        ' and type 3 spreads a multiple of UMA or minimum wage over the bimester. All of them
        ' multiply by a day count built in proportional or fixed mode. Other type values leave
        ' Total unchanged, and Tipo_mov_infonavit = 1 forces 0.
        Dim oDeduccion As CLS_CONCEPTO
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim CurrentSueldoMin As Double
        Dim DiasBimestre As Double
        Dim DiasActuales As Double
        Dim SMDF As Double
        Dim valorDInfnvt As Double = 0
        Dim SueldoIntegrado As Double
        Dim Registros As DataRow()
        Dim SQLWHERE As String
        Dim ADDEL As Integer


        Try

            oPeriodo = mPERIODO
            oTrabajador = mTRABAJADOR
            Dim Dias As Double

            ' Dias and fjB follow the same month-end rule as EAIVC in the IMSS formula; fjB adds
            ' its day only in fixed mode.
            Dias = DateTime.DaysInMonth(oPeriodo.FechaInicial.Year, oPeriodo.FechaInicial.Month)
            Dim fjB As Integer = 0
            If (Dias = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin) And (oTrabajador.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) Then
                fjB = 1

            End If

            '*****************
            oDeduccion = mCONCEPTOS("56")
            If oDeduccion.Capturado Then
                oDeduccion.Total = oDeduccion.Cap1
            Else
                'Si (tipo_mov_infonavit) = 1 no calcular
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day
                        ' for each matching gdtFALTAS row (tipo F, O, P, R, S) and each
                        ' gdtINCAPACIDADES row (tipo I, M, T) dated from FechaIniciaCredito to the
                        ' period end. Example: 61 days, 2 faltas and 1 incapacidad give 58. A
                        ' result at or below 0 is clamped to 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            'Calcula Proporcional
                            DiasBimestre = mTRABAJADOR.DiasCalculoInfonavit

                            ' The worker key has its single quotes doubled so a quote stays inside
                            ' the literal; the dates are embedded as dd/MM/yyyy text.
                            SQLWHERE = "(cve146='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                            "(fha194>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                      "(tipo IN ('F','O','P','R','S'))"

                            Registros = gdtFALTAS.Select(SQLWHERE)
                            ' ADDEL counts rows, so each falta or incapacidad record removes
                            ' exactly one day whatever it contains.
                            ADDEL = Registros.Length

                            SQLWHERE = "(CLAVE_TRABAJADOR='" & oTrabajador.Clave.Trim.Replace("'", "''") & "') and " & _
                                    "(FECHA>='" & Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(oPeriodo.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                     "(tipo in ('I','M','T'))"

                            Registros = gdtINCAPACIDADES.Select(SQLWHERE)
                            ADDEL = ADDEL + Registros.Length

                            DiasBimestre = DiasBimestre - ADDEL
                            If DiasBimestre <= 0 Then DiasBimestre = 0
                        Else

                            'Fijo
                            DiasBimestre = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total
                            ' Fixed mode sums this period's DNOM, DVAC, DIASC, DPEND, SEPD, DVAA
                            ' and SEPVA totals, plus fjB.
                            DiasBimestre = DiasBimestre + fjB

                        End If

                        ' For types 1 and 4, credits granted on or before 30 Jan 1998 take their
                        ' percentage from gdtDESCUENTOsINFONAVIT, looked up by the wage in
                        ' multiples of SMDF. Later credits use ValorCredito directly as the
                        ' percentage.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            'SI SE OTORGO ANTES DEL 30/01/1998
                            'USAR TABLA DE DESCUENTOS POR SALARIO 
                            'SI EL SUELDO INTEGRADO ESTA EN EL RANGO QUE EL PORCENTAJE DE %20,25 o 30 Tomar El Indicado


                            If (oTrabajador.FechaOtorgamiento <= New Date(1998, 1, 30)) Then
                                'Deberá tomar en cuenta el rango del sueldo integrado y el % que está en ese rango.

                                Dim dbINFO() As DataRow

                                SMDF = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' The wage is expressed in multiples of the daily base. Example:
                                ' SueldoIntegrado 450 with SMDF 100 gives 4.5, which matches a row
                                ' whose Rango_inferior is below 4.5 and whose Rango_superior is at
                                ' least 4.5; the lower bound is exclusive and the upper one
                                ' inclusive.
                                SueldoIntegrado = oTrabajador.SueldoIntegrado / SMDF

                                dbINFO = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SueldoIntegrado & _
                                " AND Rango_superior >= " & SueldoIntegrado)
                                ' A ValorCredito of 20, 25 or 30 selects the matching column, and
                                ' any other value is used as the percentage itself. If no range
                                ' row matches, valorDInfnvt stays 0 and the deduction comes out 0.
                                If dbINFO.Length > 0 Then
                                    If oTrabajador.ValorCredito = 20 Then
                                        valorDInfnvt = dbINFO(0)("20%")
                                    ElseIf oTrabajador.ValorCredito = 25 Then
                                        valorDInfnvt = dbINFO(0)("25%")
                                    ElseIf oTrabajador.ValorCredito = 30 Then
                                        valorDInfnvt = dbINFO(0)("30%")

                                    Else
                                        valorDInfnvt = mTRABAJADOR.ValorCredito

                                    End If

                                End If

                            Else
                                'si se otorgo despues del 30/01/98 tome el porcentaje de la tabla maestro
                                valorDInfnvt = mTRABAJADOR.ValorCredito

                            End If
                            ' Example: percentage 20, SueldoIntegrado 300 and 15 days give 20 ×
                            ' 300 × 15 / 100 = 900.
                            oDeduccion.Total = (valorDInfnvt * (mTRABAJADOR.SueldoIntegrado * DiasBimestre)) / 100
                            DiasActuales = ((mTRABAJADOR.SueldoIntegrado) * (valorDInfnvt / 100))

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            'Salario de Minimo
                            oDeduccion.Total = (mTRABAJADOR.ValorCredito / Dias) * (DiasBimestre)
                            DiasActuales = (mTRABAJADOR.ValorCredito / 30)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            'UMAS
                            CurrentSueldoMin = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Type 3 doubles the daily base times ValorCredito, divides by the
                            ' period's Dias_Bim and multiplies by DiasBimestre. Example: base 100,
                            ' ValorCredito 10, Dias_Bim 61 and 15 days give 2000 / 61 × 15 ≈
                            ' 491.80.
                            oDeduccion.Total = ((CurrentSueldoMin * mTRABAJADOR.ValorCredito) * 2 / oPeriodo.Dias_Bim) * DiasBimestre
                            DiasActuales = (CurrentSueldoMin * mTRABAJADOR.ValorCredito) / 30

                        End If
                    End If
                Else
                    ' Tipo_mov_infonavit = 1 zeroes the deduction whatever the credit type.
                    oDeduccion.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured amount is applied; without capture, 56A's Total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("56A").Capturado Then
                oCONCEPTOS("56A").Total = oCONCEPTOS("56A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "Descuentos varios A.E"

    '*****************************************************************
    'Cuota Sindical
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Without capture, a positive fixed amount is set first and a positive percentage is
        ' checked afterwards, so when both parameters are positive the percentage result
        ' overwrites the fixed amount. With neither positive, Total is not changed.
        Dim oDeduccion As CLS_CONCEPTO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc
        Try
            oCONCEPTOS = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            oDeduccion = oCONCEPTOS("58")

            If oDeduccion.Capturado Then
                oDeduccion.Total = oDeduccion.Cap1
            Else
                '   La Cuota Sindical se calcula por <monto-fijo> o <porciento-sd>, dependiendo de qué parámetro esté capturado

                If gPARAMS02.CuotaSindicalMonto > 0 Then
                    oDeduccion.Total = gPARAMS02.CuotaSindicalMonto
                End If

                If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                    Dim DiasTotales As Double
                    ' Days are DVIG + SEPD - DAUS, and the percentage parameter is used as a
                    ' direct multiplier with no division by 100. Example: (15 + 2 - 1) days ×
                    ' SueldoDiario 200 × 0.01 = 32.
                    DiasTotales = oCONCEPTOS("DVIG").Total + oCONCEPTOS("SEPD").Total - oCONCEPTOS("DAUS").Total
                    oDeduccion.Total = DiasTotales * oTrabajador.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    '***********************************************************************************************


    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total is reset to 0 first, so the concept is 0 unless captured. Cap1 is taken as the
        ' amount; otherwise Cap2 is multiplied by gPARAMS02.Alimentos, e.g. 10 × 25 = 250.
        Dim oDeduccion As CLS_CONCEPTO
        Dim odeducciones As CLS_COLLECTION_CONCEPTOS

        Try

            odeducciones = mCONCEPTOS
            oDeduccion = odeducciones("59")

            oDeduccion.Total = 0
            If oDeduccion.Capturado Then
                If odeducciones("59").Cap1 <> 0 Then
                    oDeduccion.Total = odeducciones("59").Cap1
                ElseIf odeducciones("59").Cap2 <> 0 Then
                    oDeduccion.Total = odeducciones("59").Cap2 * gPARAMS02.Alimentos
                Else
                    oDeduccion.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Servicios, Vivienda y Uniformes"

    ''' <summary>
    ''' Total is reset to 0 first. A captured Cap1 wins; otherwise CategoriaFactor "S" takes
    ''' SeguroVidaSindicato and every other category takes SeguroVidaConfianza, so each uncaptured
    ''' worker receives one of the two amounts.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oDeduccion As CLS_CONCEPTO
        Dim oTrabajador As CLS_TRABAJADORc

        Try
            oCONCEPTOS = mCONCEPTOS
            oDeduccion = oCONCEPTOS("60A")
            oTrabajador = mTRABAJADOR

            oDeduccion.Total = 0
            If oDeduccion.Capturado Then
                oDeduccion.Total = oDeduccion.Cap1

            Else
                If oTrabajador.CategoriaFactor = "S" Then
                    oDeduccion.Total = gPARAMS02.SeguroVidaSindicato
                Else
                    oDeduccion.Total = gPARAMS02.SeguroVidaConfianza
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "Anticipo de Sueldo/Caja"

    '***********************************************************************************************
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only captured values apply. Cap1 is multiplied by SueldoDiario (3 × 200 = 600) and takes
        ' priority; otherwise Cap2 is used as a flat amount. Without capture, Total keeps its
        ' prior value.
        Dim oDeduccion As CLS_CONCEPTO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim odeducciones As CLS_COLLECTION_CONCEPTOS

        Try
            oTrabajador = mTRABAJADOR
            odeducciones = mCONCEPTOS
            oDeduccion = odeducciones("61")

            If oDeduccion.Capturado Then
                If odeducciones("61").Cap1 <> 0 Then
                    oDeduccion.Total = oTrabajador.SueldoDiario * odeducciones("61").Cap1
                ElseIf odeducciones("61").Cap2 <> 0 Then
                    oDeduccion.Total = odeducciones("61").Cap2
                Else
                    oDeduccion.Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 is applied; otherwise concept 63 keeps its prior Total.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oDeduccion As CLS_CONCEPTO

        Try
            oCONCEPTOS = mCONCEPTOS
            oDeduccion = oCONCEPTOS("63")

            If oDeduccion.Capturado Then
                oDeduccion.Total = oDeduccion.Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Otras Deducciones"

    '***********************************************************************************************
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured Cap1 is applied; otherwise concept 65 keeps its prior Total.
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oDeduccion As CLS_CONCEPTO

        Try
            oCONCEPTOS = mCONCEPTOS
            oDeduccion = oCONCEPTOS("65")

            If oDeduccion.Capturado Then oDeduccion.Total = oDeduccion.Cap1

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    '***********************************************************************************************
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Concept 66 is charged only when concept 56 is nonzero, so 56 must be computed first, and
        ' a captured 66 is ignored while 56 is 0. Until the bimester's accumulated 66 reaches
        ' PolizaSeguroInfonavit, ordinary periods take an equal share (the policy divided by
        ' PeriodosBimestre), and the bimester's last period takes whatever remains. Example: a
        ' policy of 15 over 4 periods gives 3.75 each. If 7.5 has accumulated by the last period,
        ' that period takes 7.5.
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim oDeduccion As CLS_CONCEPTO
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS

        Try
            oPeriodo = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            oANUALES = mANUALES
            oDeduccion = oCONCEPTOS("66")

            If oCONCEPTOS("56").Total <> 0 Then   'Verifica Si existe infonavit Se cobre
                If oDeduccion.Capturado Then
                    oDeduccion.Total = oDeduccion.Cap1
                Else
                    If oANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If oPeriodo.IsBimestreFin Then
                            oDeduccion.Total = gPARAMS02.PolizaSeguroInfonavit - oANUALES("66").AcumuladoBimestral
                        Else
                            oDeduccion.Total = gPARAMS02.PolizaSeguroInfonavit / oPeriodo.PeriodosBimestre
                        End If
                    Else
                        oDeduccion.Total = 0
                    End If
                End If
            Else
                oDeduccion.Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 is applied; otherwise concept 68 keeps its prior Total.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oDeduccion As CLS_CONCEPTO

        Try
            oCONCEPTOS = mCONCEPTOS
            oDeduccion = oCONCEPTOS("68")

            If oDeduccion.Capturado Then oDeduccion.Total = oDeduccion.Cap1

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#End Region

#End Region

End Class
