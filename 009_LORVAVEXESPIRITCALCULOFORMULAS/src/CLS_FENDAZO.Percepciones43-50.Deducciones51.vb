' Partial class CLS_FENDAZO computes, for one worker and one period, concepts 43, 43A, 45 and 49,
' 46, 50 and the 51 family of tax concepts. Each method reads and writes entries of the concept
' collection passed in, keyed by concept code, so later methods see earlier results. p_50 adds its
' amount into PGR1, which d_51_ISPT_ then uses as the taxable base. d_51x_REGLAMENTO_86_ zeroes
' IMP1, CRED, 51 and 51A in special periods, which only lasts if it runs after the tax methods
' that write those entries. A recurring rule is that a captured amount in Cap1, Cap2 or Cap3,
' checked in that order, replaces the computed Total. No method returns a value; each traps any
' exception, shows it in a message box and leaves whatever totals were already written.
Imports System.Math
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.OtrasFunciones
Imports LORVAVEX.ESPIRIT.MODELO.ADMINISTRATIVO.BASE_DE_DATOS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CONEXIONES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.FUNCIONES

Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO



#Region "CÁLCULO LIQUIDACIÓN FA"
    ''' <summary>
    '''    43_LiquidacionFondoAhorroTrabajador : Liquidación del Acumulado FA TRABAJADOR.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The result is written only into the Total of concept 43; a missing key or other failure
        ' is reported through the catch below instead of reaching the caller.
        Try
            Dim mADICIONAL As CLS_CONCEPTO

            mADICIONAL = mCONCEPTOS("43")
            ' When captured, the first non-zero of Cap1, Cap2 and Cap3 wins: Cap1 = 0, Cap2 = 500
            ' and Cap3 = 200 gives 500. If all three are zero, Total is forced to 0 and the
            ' formula below is not used.
            If mADICIONAL.Capturado Then
                If mADICIONAL.Cap1 <> 0 Then
                    mADICIONAL.Total = mADICIONAL.Cap1
                ElseIf mADICIONAL.Cap2 <> 0 Then
                    mADICIONAL.Total = mADICIONAL.Cap2
                ElseIf mADICIONAL.Cap3 <> 0 Then
                    mADICIONAL.Total = mADICIONAL.Cap3
                Else
                    mADICIONAL.Total = 0
                End If
            Else
                ' When not captured, Total is the annual accumulated of 54 minus half the current
                ' Total of 71, e.g. 10000 - 800 / 2 = 9600. Concept 71 must already hold its
                ' period total when this runs, otherwise the halved amount is stale.
                mADICIONAL.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If

        Catch ex As Exception
            ' Errors are only shown, not rethrown, so the run continues with whatever Total 43
            ' held before the failure.
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    '''     43A_LiquidacionFondoAhorroEmpresa : Liquidación del Acumulado FA EMPRESA.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                                    mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Same rules as p_43 but writes concept 43A. The non-captured formula reads the same
        ' concepts 54 and 71, so 43 and 43A end with equal Totals unless one of them is captured.
        Try
            Dim mADICIONAL As CLS_CONCEPTO

            mADICIONAL = mCONCEPTOS("43A")
            If mADICIONAL.Capturado Then
                If mADICIONAL.Cap1 <> 0 Then
                    mADICIONAL.Total = mADICIONAL.Cap1
                ElseIf mADICIONAL.Cap2 <> 0 Then
                    mADICIONAL.Total = mADICIONAL.Cap2
                ElseIf mADICIONAL.Cap3 <> 0 Then
                    mADICIONAL.Total = mADICIONAL.Cap3
                Else
                    mADICIONAL.Total = 0
                End If
            Else
                mADICIONAL.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
            End If



        Catch ex As Exception

            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function

#End Region

#Region "CÁLCULO VALES DESPENSA"
    ''' <summary>
    ''' 45_ValesDespensa : Cálculo de Vales de Despensa
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Concept 45 is taken from capture or from the worker's row in gdtDATOsEXTRAS, depending
        ' on the period category. The amount is then mirrored into 49 and EX49, with its taxable
        ' and exempt split.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vInmssDiario, vInmssMax, vTotalFVD, vInmssMaxVD As Double
        Dim mDATAROW() As DataRow
        Dim mvales_despensa As Double
        Dim vValesDespensa As Double

        Try
            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            ' Sum of the Totals of DVIG, DVAC and SEPD, used below as a multiplier of smin.
            vTotalFVD = oCONCEPTOS("DVIG").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("SEPD").Total

            ' smin is fetched on every call, captured or not, so a failure here goes to the catch
            ' before concept 45 is touched.
            Dim smin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

            vInmssMaxVD = smin * 30
            vInmssMaxVD = Round(vInmssMaxVD, 0)

            vValesDespensa = 0
            ' Capture uses only Cap1, even when it is zero; Cap2 and Cap3 are not read for this
            ' concept.
            If oCONCEPTOS("45").Capturado Then
                vValesDespensa = oCONCEPTOS("45").Cap1

            Else
                ' Single quotes in the worker key are doubled so the DataTable.Select filter stays
                ' a valid string literal. Only the first matching row is used, and with no row
                ' mvales_despensa stays 0.
                mDATAROW = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                If mDATAROW.Length > 0 Then
                    ' A DBNull value in the column is read as 0.
                    mvales_despensa = IIf(Not IsDBNull(mDATAROW(0)!vales_despensa), mDATAROW(0)!vales_despensa, 0)
                End If

                'si es quincena

                If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                    ' Categories starting with Q take the amount in every period.
                    vValesDespensa = mvales_despensa
                End If
                'si es semanal, solo los periodos de la lista
                If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                    ' Categories starting with S take the amount only when the trimmed period key
                    ' occurs in this comma-separated text; InStr returns a position, and any
                    ' non-zero position counts as true. Any other category leaves the amount at 0.
                    If InStr("11504,11506,11508,11510,11512,11515,11517,11519,11521,11523,11526,11528,11530,11532,11534,11537,11539,11541,11543,11545,11547,11550,11552,", mPERIODO.Clave.Trim) Then
                        vValesDespensa = mvales_despensa
                    End If
                End If

            End If

            ' 45 and 49 always receive the same value, including 0.
            oCONCEPTOS("45").Total = vValesDespensa
            oCONCEPTOS("49").Total = vValesDespensa  '--- VALES
            ' EX49 and the Exento and Gravado of 49 are updated only for a non-zero amount; at
            ' zero they keep their previous values.
            If oCONCEPTOS("45").Total <> 0 Then
                vInmssDiario = smin * vTotalFVD
                vInmssMax = IIf(oCONCEPTOS("45").Total <= vInmssDiario, oCONCEPTOS("45").Total, vInmssDiario)
                oCONCEPTOS("EX49").Total = oCONCEPTOS("45").Total '--- VALES
                ' The whole amount is set as exempt, so Gravado works out to 0. For example, 600
                ' in vouchers gives 49.Total = 600, Exento = 600 and Gravado = 600 - 600 = 0.
                oCONCEPTOS("49").Exento = oCONCEPTOS("45").Total
                oCONCEPTOS("49").Gravado = oCONCEPTOS("49").Total - oCONCEPTOS("49").Exento
            End If

        Catch ex As Exception
            ' The worker key is added to the message so the failing record can be found in a batch
            ' run.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#Region "CÁLCULO SUBSIDIO POR INCAPACIDAD"
    ''' <summary>
    '''     46_SUBSIDIO_POR_INCAP_ : Se calcula a partir de un porcentaje del salario diario del trabajador.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The calculation runs only when gPARAMS02.Subsidio_Incap is non-zero. That same setting
        ' then chooses whether the total is taxed (1) or exempt (2).
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap Then
                ' Cap1 is multiplied by 40% of the daily wage: SueldoDiario 300 with Cap1 = 3
                ' gives 300 * 0.4 * 3 = 360. Cap2 uses the full daily wage, so 300 * 2 = 600, and
                ' Cap3 is taken as a ready amount. With all three at zero the existing Total is
                ' left unchanged.
                If oCONCEPTOS("46").Cap1 <> 0 Then
                    oCONCEPTOS("46").Total = oTRABAJADOR.SueldoDiario * 0.4 * oCONCEPTOS("46").Cap1

                ElseIf oCONCEPTOS("46").Cap2 <> 0 Then
                    oCONCEPTOS("46").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("46").Cap2
                ElseIf oCONCEPTOS("46").Cap3 <> 0 Then
                    oCONCEPTOS("46").Total = oCONCEPTOS("46").Cap3
                End If

                ' Values of Subsidio_Incap other than 1 or 2 still compute Total but leave Exento
                ' and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    oCONCEPTOS("46").Exento = 0
                    oCONCEPTOS("46").Gravado = oCONCEPTOS("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    oCONCEPTOS("46").Exento = oCONCEPTOS("46").Total
                    oCONCEPTOS("46").Gravado = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CÁLCULO AJUSTE SUELDOS NETOS"
    ''' <summary>
    '''     50_AJUSTE_SUELDOS_NETOS_ : Por Captura.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 50 takes the first non-zero capture; with none, its current Total is kept and is
        ' still added to PGR1. PGR1 is increased with +=, so each call adds again. It must run
        ' once per calculation and before d_51_ISPT_ reads PGR1 as the tax base.
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("50").Cap1 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap1
            ElseIf oCONCEPTOS("50").Cap2 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap2
            ElseIf oCONCEPTOS("50").Cap3 <> 0 Then
                oCONCEPTOS("50").Total = oCONCEPTOS("50").Cap3
            End If

            'Se agrega el Valor de "Sueldo + Ajuste" al concepto de Sueldo
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("50").Total
            ' The adjustment is fully taxable: Exento is 0, so Gravado equals Total.
            oCONCEPTOS("50").Exento = 0
            oCONCEPTOS("50").Gravado = oCONCEPTOS("50").Total - oCONCEPTOS("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "CÁLCULO ISPT ANUAL"

    ''' <summary>
    '''    51X_REGLAMENTO_86_PTU_ :
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Extra tax on the taxable part of concept 31 when its Reglamento is 86. The tax on the
        ' salary alone is compared with the tax on the salary plus a monthly share of that amount.
        ' The difference becomes a rate, which is applied to the whole taxable amount and stored
        ' in 51B.
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS As Integer
        Dim mSalario_Mensual As Double
        Dim oImpuesto1 As New CLS_IMPUESTOS
        Dim oImpuesto2 As New CLS_IMPUESTOS
        Dim oImpuesto3 As New CLS_IMPUESTOS
        Dim vValor_PTU_Grav, mPtu_Ordinaria As Double
        Dim mPtu_Adicional, mSalario_Mensual2, mImpuesto_PTU, mImpuesto_Diferencia, mDif_Factor, mDif_Ptu_Grav As Double

        Try
            oCONCEPTOS = mCONCEPTOS

            ' The month length comes from the period's start date, so a period starting in
            ' February uses 28 or 29 days, e.g. SueldoDiario 200 over 28 days gives 5600.
            mDIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSalario_Mensual = mTRABAJADOR.SueldoDiario * mDIAS
            ' oImpuesto1 holds the tax on the salary alone and is the baseline subtracted below.
            oImpuesto1.CalculoReglamento113SinSubsEmp_(mSalario_Mensual)
            'd PTU grav = conc 31 total - conc EX 31
            If oCONCEPTOS("31").Reglamento = 86 Then
                vValor_PTU_Grav = oCONCEPTOS("31").Total - oCONCEPTOS("EX31").Total
                ' The taxable amount is turned into a monthly share: 31.Total 10000 minus EX31
                ' 2000 gives 8000, and 8000 / 365 * 30.4 ≈ 666.30.
                mPtu_Ordinaria = vValor_PTU_Grav / 365 * 30.4
                mSalario_Mensual2 = mSalario_Mensual + mPtu_Ordinaria
                oImpuesto2.CalculoReglamento113SinSubsEmp_(mSalario_Mensual2)
                ' This is the extra tax caused by adding that share to the salary.
                mImpuesto_PTU = oImpuesto2.ISPT - oImpuesto1.ISPT

                If mPtu_Ordinaria <> 0 Then     'Div/0
                    ' The guard on the monthly share avoids a division by zero. A tax difference
                    ' of 100 gives 100 / 666.30 ≈ 0.1501, and 8000 * 0.1501 ≈ 1200.7 goes to 51B.
                    mDif_Factor = mImpuesto_PTU / mPtu_Ordinaria
                    mPtu_Adicional = vValor_PTU_Grav * mDif_Factor
                Else
                    mPtu_Adicional = 0
                End If

            Else
                mPtu_Adicional = 0
            End If

            ' 51B is overwritten on every call, with 0 when concept 31 is not under Reglamento 86.
            oCONCEPTOS("51B").Total = mPtu_Adicional

        Catch ex As Exception
            MessageBox.Show("CLS_FENDAZO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    '''     51_ISR_ :
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the tax for PGR1. PGR1 is averaged per day, over the current period alone when
        ' IsMesInicio is true, or over the current period plus the month's accumulated values from
        ' mANUALES otherwise. The average is scaled by 30.4166 into a monthly base and looked up
        ' in the tax tables. The tax and credit are then prorated back to the days and reduced by
        ' what the month already holds. The method is Overridable, so a derived class can replace
        ' it.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO
            Dim oAnuales As CLS_COLLECTION_CONCEPTOS
            '----
            Dim vLimiteInferior As Double
            Dim vCuotaFija As Double
            Dim vExcedente As Double
            Dim vImporteGravado As Double
            '-------
            Dim vImporteISPT As Double
            Dim vImporteSubsidio As Double
            Dim vISPT As Double
            Dim vDIAS_ANUALES_base As Double
            Dim vDIAS_ANUALES_man As Double
            Dim vDIAS_ANUALES_total As Double
            Dim vISPTBase As Double


            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            oAnuales = mANUALES

            '--

            vDIAS_ANUALES_base = (oCONCEPTOS("DVIG").Total + oCONCEPTOS("DVAC").Total + oCONCEPTOS("DPEND").Total)
            ' Days already accumulated in the month for the same three day concepts, taken from
            ' mANUALES.
            vDIAS_ANUALES_man = (oAnuales("DVIG").AcumuladoMensual + oAnuales("DPEND").AcumuladoMensual + oAnuales("DVAC").AcumuladoMensual)
            vDIAS_ANUALES_total = vDIAS_ANUALES_base + vDIAS_ANUALES_man

            'Calcular la Base del ISPT
            If oPERIODO.IsMesInicio Then
                ' In the IsMesInicio case, PGR1 6000 over 15 days gives 6000 / 15 * 30.4166 =
                ' 12166.64. With no days the base is 0 instead of a division by zero.
                If vDIAS_ANUALES_base > 0 Then
                    vISPTBase = (oCONCEPTOS("PGR1").Total / vDIAS_ANUALES_base) * 30.4166
                Else
                    vISPTBase = 0
                End If
            Else
                ' Later periods pool pay and days with the month's accumulated values. For
                ' example, 6000 now plus 6000 accumulated over 15 + 15 days gives 12000 / 30 *
                ' 30.4166 = 12166.64, the same base when the daily rate is steady.
                vISPTBase = oCONCEPTOS("PGR1").Total + oAnuales("PGR1").AcumuladoMensual
                If (vDIAS_ANUALES_base + vDIAS_ANUALES_man) <> 0 Then
                    vISPTBase = vISPTBase / (vDIAS_ANUALES_base + vDIAS_ANUALES_man)

                    vISPTBase = vISPTBase * 30.4166
                Else
                    vISPTBase = 0
                End If

            End If

            'CAPTURADO 
            If oCONCEPTOS("PGR1").Cap1 <> 0 Then
                ' A captured PGR1 replaces the Total and recomputes the base over the current days
                ' only, ignoring the accumulated amounts even when IsMesInicio is false.
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                vISPTBase = If(vDIAS_ANUALES_base > 0, (oCONCEPTOS("PGR1").Total / vDIAS_ANUALES_base) * 30.4166, 0)
            ElseIf oCONCEPTOS("PGR1").Cap2 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap2
                vISPTBase = If(vDIAS_ANUALES_base > 0, (oCONCEPTOS("PGR1").Total / vDIAS_ANUALES_base) * 30.4166, 0)
            ElseIf oCONCEPTOS("PGR1").Cap3 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap3
                vISPTBase = If(vDIAS_ANUALES_base > 0, (oCONCEPTOS("PGR1").Total / vDIAS_ANUALES_base) * 30.4166, 0)
            End If

            'Calcular el ISPT
            Dim oTablaImpuestos As CLS_TABLAS_IMPUESTOS
            ' Table 113 supplies the tax row for the base, and table 115 supplies the credit row
            ' used further down.
            oTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vISPTBase)
            Dim oTablaSubsidiosEmp As CLS_TABLAS_IMPUESTOS
            oTablaSubsidiosEmp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vISPTBase)
            Dim oTablaSubsidios As CLS_TABLAS_IMPUESTOS
            oTablaSubsidios = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vISPTBase)

            vLimiteInferior = oTablaImpuestos.LimiteInferior
            vCuotaFija = oTablaImpuestos.CuotaFija
            vExcedente = oTablaImpuestos.Excedente / 100
            ' Tax = (base - lower limit) * excedente% + fixed fee. A base of 12166.64 with lower
            ' limit 10000, 20% and fee 800 gives 2166.64 * 0.20 + 800 = 1233.33.
            vImporteGravado = vISPTBase - vLimiteInferior

            vISPT = (vImporteGravado * vExcedente) + vCuotaFija

            ' The monthly tax is prorated back to the days. In the first period, 1233.33 / 30.4166
            ' * 15 ≈ 608.2. In later periods, 1233.33 / 30.4166 * 30 ≈ 1216.4, minus accumulated
            ' IMP1 of, say, 600, leaves 616.4.
            If oPERIODO.IsMesInicio Then
                oCONCEPTOS("IMP1").Total = (vISPT / 30.4166) * vDIAS_ANUALES_base
            Else
                oCONCEPTOS("IMP1").Total = ((vISPT / 30.4166) * (vDIAS_ANUALES_base + vDIAS_ANUALES_man)) - oAnuales("IMP1").AcumuladoMensual
            End If

            ' A captured IMP1 overrides the computed tax only when Capturado is set and a Cap is
            ' non-zero.
            If oCONCEPTOS("IMP1").Capturado Then
                If oCONCEPTOS("IMP1").Cap1 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
                ElseIf oCONCEPTOS("IMP1").Cap2 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap2
                ElseIf oCONCEPTOS("IMP1").Cap3 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap3
                End If
            End If

            ' SUBS and SUBN are cleared on every run.
            oCONCEPTOS("SUBS").Total = 0
            oCONCEPTOS("SUBN").Total = 0

            ' Only the CuotaFija of the credit row is used. It is prorated and netted against the
            ' month's accumulated CRED in the same way as IMP1.
            vImporteSubsidio = oTablaSubsidios.CuotaFija
            If oPERIODO.IsMesInicio Then
                oCONCEPTOS("CRED").Total = vImporteSubsidio / 30.4166 * vDIAS_ANUALES_base
            Else
                oCONCEPTOS("CRED").Total = (vImporteSubsidio / 30.4166 * (vDIAS_ANUALES_base + vDIAS_ANUALES_man)) - oAnuales("CRED").AcumuladoMensual
            End If

            ' The CRED capture is applied without checking Capturado, so any non-zero Cap replaces
            ' the computed credit.
            If oCONCEPTOS("CRED").Cap1 <> 0 Then

                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1

            ElseIf oCONCEPTOS("CRED").Cap2 <> 0 Then

                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap2

            ElseIf oCONCEPTOS("CRED").Cap3 <> 0 Then

                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap3

            End If


            ' Net = tax minus credit. A positive result goes to 51 with 51A zeroed; otherwise 51A
            ' carries the negative or zero amount, e.g. 608.2 - 700 = -91.8 in 51A.
            vISPT = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total
            If vISPT > 0 Then
                oCONCEPTOS("51").Total = vISPT
                oCONCEPTOS("51A").Total = 0
            Else
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = vISPT
            End If

            ' IMP1 can be negative when the month's accumulated tax exceeds the prorated total. In
            ' that case it moves to 800 as a positive amount and both 51 and 51A are cleared,
            ' overriding the split above.
            If oCONCEPTOS("IMP1").Total < 0 Then
                oCONCEPTOS("800").Total = oCONCEPTOS("IMP1").Total * (-1)
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = 0
            End If


            'Captura
            If oCONCEPTOS("51").Capturado Then


                ' A captured 51 replaces the result only when Capturado is set. 51A below is
                ' replaced by any non-zero Cap regardless of the flag, and neither capture clears
                ' the other.
                If oCONCEPTOS("51").Cap1 <> 0 Then

                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1

                ElseIf oCONCEPTOS("51").Cap2 <> 0 Then

                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2

                ElseIf oCONCEPTOS("51").Cap3 <> 0 Then

                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3

                End If


            End If
            If oCONCEPTOS("51A").Cap1 <> 0 Then

                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1

            ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then

                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2

            ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then

                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3

            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' d_51_ISPT_SegunTabla  :
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Taxes the gross PGR1 directly with the table named by the period's Tabla_Ispt, with no
        ' day averaging and no monthly accumulation.
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim vISPTBase As Double
            Dim vImporteISPT As Double
            Dim vImporteSubsidio As Double
            Dim vISPT As Double

            oTRABAJADOR = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            vISPTBase = oCONCEPTOS("PGR1").Total  '--- es bruto
            vImporteISPT = 0
            vImporteSubsidio = 0
            ' A zero or negative base skips both lookups, leaving IMP1 and CRED at 0.
            If vISPTBase > 0 Then
                vImporteISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, vISPTBase)
                vImporteSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, vISPTBase)
            End If
            oCONCEPTOS("IMP1").Total = vImporteISPT
            oCONCEPTOS("CRED").Total = vImporteSubsidio

            vISPT = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

            ' When the tax exactly equals the credit, neither branch runs, and 51 and 51A keep
            ' whatever they held before.
            If vISPT > 0 Then
                oCONCEPTOS("51").Total = vISPT
                oCONCEPTOS("51A").Total = 0
            ElseIf vISPT < 0 Then
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = vISPT
            End If
            ' A captured 51 clears 51A. A captured 51A, checked afterwards, clears 51, so if both
            ' are flagged 51 ends at 0.
            If oCONCEPTOS("51").Capturado Then
                oCONCEPTOS("51A").Total = 0
                If oCONCEPTOS("51").Cap1 <> 0 Then

                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1

                ElseIf oCONCEPTOS("51").Cap2 <> 0 Then

                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2

                ElseIf oCONCEPTOS("51").Cap3 <> 0 Then

                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3

                End If
            End If
            If oCONCEPTOS("51A").Capturado Then
                oCONCEPTOS("51").Total = 0
                If oCONCEPTOS("51A").Cap1 <> 0 Then

                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1

                ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then

                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2

                ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then

                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''     51X_REGLAMENTO_86_ : 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Applies the same rate method as d_51x_REGLAMENTO_86_PTU_ to concepts 30 and 21
        ' separately, each measured against the tax on the salary alone. Their sum is written to
        ' 51B, and the month is fixed at 30 days.
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS As Integer
        Dim mSalario_Mensual As Double
        Dim oImpuesto1 As New CLS_IMPUESTOS
        Dim oImpuesto2 As New CLS_IMPUESTOS
        Dim oImpuesto3 As New CLS_IMPUESTOS
        'Conceptos PTU
        Dim vValor_PTU_Grav, mPtu_Ordinaria As Double
        Dim mPtu_Adicional, mSalario_Mensual2, mImpuesto_PTU, mImpuesto_Diferencia, mDif_Factor, vimp_diferencia, mDif_Ptu_Grav As Double
        ''Conceptos Finiquito
        Dim vValor_Fin_Grav, mfini_Ordinaria As Double
        Dim mfini_Adicional, mSalario_Mensual3, mImpuesto_fini, mImpuesto_Difx As Double
        Dim mDif_Factor2, mDifpgr1 As Double

        Try
            oCONCEPTOS = mCONCEPTOS

            'Reglamento de Periodo
            mDIAS = 30
            mSalario_Mensual = mTRABAJADOR.SueldoDiario * mDIAS
            oImpuesto1.CalculoReglamento113SinSubsEmp_(mSalario_Mensual)

            ' A captured 51B, or else a captured 51D, supplies the amount directly from Cap1 and
            ' skips the calculation for concept 30.
            If oCONCEPTOS("30").Reglamento = 86 Then
                If oCONCEPTOS("51B").Capturado Then
                    mPtu_Adicional = oCONCEPTOS("51B").Cap1
                ElseIf oCONCEPTOS("51D").Capturado Then
                    mPtu_Adicional = oCONCEPTOS("51D").Cap1
                Else
                    'd PTU grav = conc 30 total - conc EX 30
                    vValor_PTU_Grav = oCONCEPTOS("30").Total - oCONCEPTOS("EX30").Total
                    ' 30.Total 8300 minus EX30 1000 gives 7300, and 7300 / 365 * 30 = 600 is the
                    ' monthly share added to the salary.
                    mPtu_Ordinaria = vValor_PTU_Grav / 365 * mDIAS
                    mSalario_Mensual2 = mSalario_Mensual + mPtu_Ordinaria
                    oImpuesto2.CalculoReglamento113SinSubsEmp_(mSalario_Mensual2)
                    mImpuesto_PTU = oImpuesto2.ISPT - oImpuesto1.ISPT

                    If mPtu_Ordinaria <> 0 Then
                        mDif_Factor = mImpuesto_PTU / mPtu_Ordinaria
                        mPtu_Adicional = vValor_PTU_Grav * mDif_Factor
                    Else
                        mPtu_Adicional = 0
                    End If
                End If

            Else
                mPtu_Adicional = 0
            End If

            'calculo datos finiquito REGLAMENTO 86
            If oCONCEPTOS("21").Reglamento = 86 Then
                'd Fin grav = conc 21 total - conc EX 21
                vValor_Fin_Grav = oCONCEPTOS("21").Total - oCONCEPTOS("EX21").Total
                ' Concept 21 gets its own tax run in oImpuesto3. Both differences are measured
                ' from the same baseline oImpuesto1, not from each other.
                mfini_Ordinaria = vValor_Fin_Grav / 365 * mDIAS
                mSalario_Mensual3 = mSalario_Mensual + mfini_Ordinaria
                oImpuesto3.CalculoReglamento113SinSubsEmp_(mSalario_Mensual3)
                mImpuesto_Difx = oImpuesto3.ISPT - oImpuesto1.ISPT

                If mfini_Ordinaria <> 0 Then
                    mDif_Factor2 = mImpuesto_Difx / mfini_Ordinaria
                    mfini_Adicional = vValor_Fin_Grav * mDif_Factor2
                Else
                    mfini_Adicional = 0
                End If

            Else
                mfini_Adicional = 0
            End If


            ' 51B always receives the sum, replacing any earlier Total.
            oCONCEPTOS("51B").Total = mPtu_Adicional + mfini_Adicional
            'En periodo especial (no especial 2) no se calcula el impuesto
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' In a period that is IsEspecial but not IsEspecial2, the tax concepts are zeroed.
                ' d_51_ISPT_ and d_51_ISPT_SegunTabla write these same entries, so this only holds
                ' if it runs after them.
                oCONCEPTOS("51A").Total = 0
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("IMP1").Total = 0
                oCONCEPTOS("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FENDAZO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''     51xx_REGLAMENTO_79_ :
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Applies the worker's effective monthly rate, table tax divided by monthly salary, to
        ' PGR3 and stores it in 51C. A salary of 9000 with tax 900 gives 10%, so PGR3 of 5000
        ' yields 500. With a zero salary, 51C is left untouched.
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS As Integer
        Dim mSalario_Mensual As Double
        Dim mPORCENTAJE As Double = 0
        Dim mACUMULADO_ANUAL As Double
        Dim mImpuesto As Double
        Dim oImpuesto As New CLS_IMPUESTOS

        Try
            oCONCEPTOS = mCONCEPTOS
            mDIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            mSalario_Mensual = mTRABAJADOR.SueldoDiario * mDIAS
            If mSalario_Mensual > 0 Then
                ' Uses CalculoReglamento113_ instead of the SinSubsEmp variant used by the
                ' Reglamento 86 methods.
                oImpuesto.CalculoReglamento113_(mSalario_Mensual)
                mPORCENTAJE = oImpuesto.ISPT / mSalario_Mensual
                mACUMULADO_ANUAL = oCONCEPTOS("PGR3").Total * mPORCENTAJE
                oCONCEPTOS("51C").Total = mACUMULADO_ANUAL
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FENDAZO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''     51D_AjusteAnualIspt  : 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Only a captured 51D is set: with Cap3 at 0 the Total is Cap1, otherwise it is 0.01. When
        ' not captured, Total is left as is.
        Try
            Dim mADICIONAL As CLS_CONCEPTO

            mADICIONAL = mCONCEPTOS("51D")
            If mADICIONAL.Capturado Then
                If mADICIONAL.Cap3 = 0 Then
                    mADICIONAL.Total = mADICIONAL.Cap1
                Else
                    mADICIONAL.Total = 0.01
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    '''<summary>
    '''     51B_AJUSTE_ISPT_ : 
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first non-zero capture replaces Total. With none, the earlier Total, such as one
        ' from the Reglamento 86 methods, is kept, so running this afterwards does not erase their
        ' result.
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51B").Cap1 <> 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            ElseIf oCONCEPTOS("51B").Cap2 <> 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap2
            ElseIf oCONCEPTOS("51B").Cap3 <> 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    '''<summary>
    '''     51C_AJUSTE_CREDITO_ : Por Captura.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mSALDOS"></param>
    Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim oSALDO As CLS_SALDOS
            Dim mSaldo As Double

            'Captura Manual
            If mCONCEPTOS("51C").Capturado Then
                ' A captured 51C uses only Cap1, and a zero Cap1 gives a Total of 0.
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            Else
                ' Otherwise every saldo for 51C adds its installment to the existing Total with
                ' +=, so a value from d_51xx_REGLAMENTO_79_ or an earlier call is kept and
                ' increased.
                If mSALDOS IsNot Nothing Then
                    For Each oSALDO In mSALDOS

                        If oSALDO.ClaveConcepto = "51C" Then
                            ' This is the balance left after the installment. Saldo 1000 with
                            ' Descuento 300 adds 300 and leaves 700; Saldo 200 with Descuento 300
                            ' adds only 200 and leaves 0. With several matching saldos, Saldo ends
                            ' as the last one's remainder.
                            mSaldo = oSALDO.Saldo - oSALDO.Descuento

                            mCONCEPTOS("51C").Total += IIf(mSaldo > 0, oSALDO.Descuento, oSALDO.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(mSaldo > 0, mSaldo, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
