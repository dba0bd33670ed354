' Computes payroll deduction concepts 52 through 56 for one worker and one period by reading and
' writing Total, Exento and Gravado on the shared concepts collection. Each function first honours
' a captured amount (Cap1, or the first non-zero of Cap1, Cap2, Cap3) and otherwise derives the
' total from other concepts' totals, gPARAMS02 parameters and MOD_TABLAS lookup tables. Several
' results read concepts totalled elsewhere (42, 45, 51, 51A, 51B, 51C, 52, 53, PERC, NOGR and the
' day counters), so those must be computed before these functions run. d_52_Imss also writes 52A
' and DNOM, and d_53_VALES_DESPENSA_ can overwrite 45, which later calls read. Errors are caught
' and shown in a message box, and any totals written before the failure stay as they are.
Option Strict Off
Option Explicit On
Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds concept 52 as the sum of five parts. Each part is a rate from the newest dbPORCIMSS
    ''' row times a salary base times a day count. The last two parts are also stored alone in 52A.
    ''' No value is returned; results live only in the collection.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO,
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
               ByVal operacion As String) As Object
        Try

            Dim mCon As CLS_CONCEPTO
            Dim vTrabajador As CLS_TRABAJADORc
            Dim vConceptos As CLS_COLLECTION_CONCEPTOS
            Dim vManuales As CLS_COLLECTION_CONCEPTOS

            Dim dRows As DataRow()
            Dim dRSalario As DataRow

            Dim Salario_Minimo As Double

            Dim UMA As Double

            Dim PorMLE As Double
            Dim PorIVM As Double
            Dim PorCTIP As Double
            Dim PORGRAV As Double
            Dim PORCCV As Double
            Dim ENFERMEDAD As Double
            Dim MES As Integer
            Dim MLE As Double
            Dim IVM As Double
            Dim CTIP As Double
            Dim GRAV As Double
            Dim CVST As Integer
            Dim IVST As Integer
            Dim asistencia As Integer
            Dim asmple As Integer
            Dim adigto As Integer
            Dim alicte As Integer
            Dim alicte1 As Integer
            Dim dias_nss As Integer
            Dim tiene_ndom As Integer

            Dim dias, total_dias As Integer
            Dim diasincap As Integer
            Dim diasate As Integer

            vConceptos = mCONCEPTOS
            vTrabajador = mTRABAJADOR
            vManuales = mANUALES
            ' Both UMA and Salario_Minimo take the daily UMA when concept 52 has AplicaUma = "SI",
            ' and the DF minimum wage otherwise; only UMA feeds the caps below.
            UMA = IIf(vConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Salario_Minimo = IIf(vConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' MES is the number of days in the month where the period starts, for example 31 for a
            ' period starting in January; it is used only to test for a 31-day month.
            MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' Starts from the monthly accumulated DAUS in the manual collection and subtracts the
            ' monthly accumulations of DINCAP, DIASM and DIAST.
            diasate = vManuales.Item("DAUS").AcumuladoMensual
            diasate = diasate - (vManuales.Item("DINCAP").AcumuladoMensual + vManuales.Item("DIASM").AcumuladoMensual + vManuales.Item("DIAST").AcumuladoMensual)
            If dias >= 7 Then
                diasate = diasate - 7
            Else
                diasate = 0
            End If

            ' Same subtraction on this period's totals. Example: DAUS 3, DINCAP 1, DIASM 0, DIAST
            ' 0 gives diasincap 2, which is later taken off the alicte day counts.
            diasincap = vConceptos.Item("DAUS").Total
            diasincap = diasincap - (vConceptos.Item("DINCAP").Total + vConceptos.Item("DIASM").Total + vConceptos.Item("DIAST").Total)

            total_dias = diasate + diasincap
            total_dias = IIf(total_dias < 0, 0, total_dias)

            ' Base days for the contribution are the period's DVIG plus DPEND.
            dias_nss = vConceptos.Item("DVIG").Total + vConceptos.Item("DPEND").Total

            tiene_ndom = 0
            ' One extra day is added only when all of these hold: the month has 31 days, the
            ' period category starts with Q or M, it is the month-end period, the worker's
            ' category factor is C, PagoConfianza is on, and the operation is "N". VB's And
            ' evaluates every operand.
            If MES = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And vTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                tiene_ndom = 1
            End If

            mCon = mCONCEPTOS("52")

            dias_nss = dias_nss + tiene_ndom

            ' asistencia, asmple and adigto all get the base days minus DINCAP, DIASM and DIAST.
            ' Example: DVIG 15, DPEND 0, extra day 1, DINCAP 2 gives 14.
            asistencia = dias_nss - (vConceptos.Item("DINCAP").Total + vConceptos.Item("DIASM").Total + vConceptos.Item("DIAST").Total)

            asmple = dias_nss - (vConceptos.Item("DINCAP").Total + vConceptos.Item("DIASM").Total + vConceptos.Item("DIAST").Total)

            adigto = dias_nss - (vConceptos.Item("DINCAP").Total + vConceptos.Item("DIASM").Total + vConceptos.Item("DIAST").Total)

            ' The alicte counts also subtract diasincap. With the example above and diasincap 2,
            ' the result is 16 - 2 - 2 = 12.
            alicte = dias_nss - diasincap - (vConceptos.Item("DINCAP").Total + vConceptos.Item("DIASM").Total + vConceptos.Item("DIAST").Total)

            alicte1 = dias_nss - diasincap - (vConceptos.Item("DINCAP").Total + vConceptos.Item("DIASM").Total + vConceptos.Item("DIAST").Total)

            ' Every day count is clamped at zero, so a period with more absences than base days
            ' adds nothing instead of a negative amount.
            asistencia = IIf(asistencia < 0, 0, asistencia)

            asmple = IIf(asmple < 0, 0, asmple)
            adigto = IIf(adigto < 0, 0, adigto)
            alicte = IIf(alicte < 0, 0, alicte)
            alicte1 = IIf(alicte1 < 0, 0, alicte1)

            ' A captured amount takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if all are
            ' zero. Only the Cap1 path also adds the amount to the DNOM total, and 52A is not
            ' touched in this branch.
            If mCon.Capturado Then

                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                    mCONCEPTOS("DNOM").Total += mCon.Cap1
                ElseIf mCon.Cap2 <> 0 Then
                    mCon.Total = mCon.Cap2
                ElseIf mCon.Cap3 <> 0 Then
                    mCon.Total = mCon.Cap3
                Else
                    mCon.Total = 0
                End If

            Else

                '///////////////////////////////////////////////////////
                ' SI EL SUELDO DIARIO DEL TRABAJADOR ES MENOR A EL SALARIO MINIMO GENERAL
                '//////////////////////////////////////////////////////

                If vTrabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then

                    ' A daily salary below 1.0452 times the DF minimum wage gives 52 = 0 and exits
                    ' at once. Example: a minimum wage of 100 sets the threshold at 104.52. 52A
                    ' keeps whatever value it already had.
                    vConceptos("52").Total = 0

                    Exit Function

                Else

                    '////DE AQUI EN ADELANTE; el trabajador tiene salario diario 

                    Dim aguinaldo = ((vConceptos.Item("DVAC").Total * vConceptos.Item("21").Total) + vConceptos.Item("30").Total) / 365

                    Dim allnom1 = ((vConceptos.Item("10").Total + vConceptos.Item("19").Total + vConceptos.Item("18").Total + vConceptos.Item("17").Total + vConceptos.Item("45").Total) / dias_nss)

                    ' SueldoIntegrado feeds MLE, IVM and CTIP. GRAV and ENFERMEDAD read the same
                    ' worker property directly.
                    Dim SueldoIntegrado = vTrabajador.SueldoIntegrado

                    '////////////////////////////////////////////////////////////////////////////
                    '// Para imss Se necesitan los datos de la Nueva ley(Aplicacion parcial)
                    '///////////////////////////////////////////////////////////////////////////
                    dRows = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    ' The filter keeps rate rows dated up to the period end, newest first, so
                    ' dRows(0) is the rate set in force. If there is no row, every rate and cap
                    ' stays 0 and every part comes out 0.
                    If dRows.Length > 0 Then
                        dRSalario = dRows(0)
                        ' A null column becomes 0. The five rates are percentages divided by 100
                        ' below. CVST and IVST are integer multiples of UMA used as caps.
                        PorMLE = IIf(Not IsDBNull(dRSalario.Item("cpt")), dRSalario.Item("cpt"), 0)
                        PorIVM = IIf(Not IsDBNull(dRSalario.Item("pdt")), dRSalario.Item("pdt"), 0)
                        PorCTIP = IIf(Not IsDBNull(dRSalario.Item("crpt")), dRSalario.Item("crpt"), 0)
                        PORGRAV = IIf(Not IsDBNull(dRSalario.Item("ivt")), dRSalario.Item("ivt"), 0)
                        PORCCV = IIf(Not IsDBNull(dRSalario.Item("cvt")), dRSalario.Item("cvt"), 0)
                        CVST = IIf(Not IsDBNull(dRSalario.Item("cvst")), dRSalario.Item("cvst"), 0)
                        IVST = IIf(Not IsDBNull(dRSalario.Item("ivst")), dRSalario.Item("ivst"), 0)
                    End If

                    ' MLE is charged only on the part of the integrated salary above three UMA.
                    ' Example: salary 500, UMA 100, rate 0.4, 14 days gives 200 * 0.004 * 14 =
                    ' 11.2. A salary below three UMA goes negative and is clamped to 0.
                    MLE = (SueldoIntegrado - (UMA * 3)) * (PorMLE / 100) * asistencia
                    If MLE < 0 Then MLE = 0
                    ' IVM and CTIP apply their rates to the whole integrated salary, each times
                    ' its own day count.
                    IVM = SueldoIntegrado * (PorIVM / 100) * asmple
                    CTIP = SueldoIntegrado * (PorCTIP / 100) * adigto

                    ' The GRAV base is capped at IVST times UMA. Example: IVST 25 and UMA 100 give
                    ' a cap of 2500, so a salary of 3000 is charged on 2500 and a salary of 500 on
                    ' 500.
                    If vTrabajador.SueldoIntegrado >= IVST * UMA Then
                        GRAV = (UMA * IVST) * (PORGRAV / 100) * alicte
                    Else
                        GRAV = (vTrabajador.SueldoIntegrado * (PORGRAV / 100) * alicte)

                    End If

                    ' ENFERMEDAD uses the same cap rule with CVST, PORCCV and alicte1.
                    If vTrabajador.SueldoIntegrado >= CVST * UMA Then
                        ENFERMEDAD = (UMA * CVST) * (PORCCV / 100) * alicte1
                    Else
                        ENFERMEDAD = (vTrabajador.SueldoIntegrado * (PORCCV / 100) * alicte1)
                    End If

                    If MLE < 0 Then MLE = 0

                    ' 52 holds all five parts. 52A holds only GRAV plus ENFERMEDAD, so its amount
                    ' is already included in 52.
                    vConceptos("52").Total = MLE + IVM + CTIP + GRAV + ENFERMEDAD
                    vConceptos("52A").Total = GRAV + ENFERMEDAD
                End If


            End If


        Catch excep As Exception
            MessageBox.Show("d_52_IMSS_ : " & excep.Message)
        End Try

    End Function
    ''' <summary>
    ''' If 52A was captured, Cap1 replaces the total, including any value d_52_Imss wrote earlier.
    ''' Otherwise the existing total is kept. Exento and Gravado are set to 0 in both cases.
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
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With
        Catch excep As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & excep.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 52D: a captured Cap1 replaces the total, otherwise the total is kept, and
    ''' Exento and Gravado are always zeroed.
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
        Catch excep As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & excep.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is written to both 53 and 45. Otherwise 53 copies 45. Either way the two are
    ''' equal after this call, and d_53D_VALES_DESPENSA_ reads 53 afterwards.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch excep As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & excep.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 52A for 53A: a captured Cap1 sets the total, and Exento and Gravado are
    ''' always zeroed.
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
        Catch excep As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53B changes only when captured; otherwise its total is left as it was.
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
        Catch excep As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' 53C changes only when captured; otherwise its total is left as it was.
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
        Catch excep As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured 53D takes Cap1. Otherwise, for company "002" in the month-end period with type
    ''' factor SPA, SNA or SMB, it is 0.001 times the 53 total; for example 53 = 1200 gives 1.2. In
    ''' every other case the total is unchanged.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (mTRABAJADOR.TipoFactor.Trim = "SPA" Or mTRABAJADOR.TipoFactor.Trim = "SNA" Or mTRABAJADOR.TipoFactor.Trim = "SMB") Then
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If

            End With
        Catch excep As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & excep.Message)
        End Try

    End Function

    ''' <summary>
    ''' When 54 is captured, a non-zero Cap1 sets both 54 and 54A, and Cap1 = 0 leaves both
    ''' unchanged. When it is not captured, both copy 42, and TipoNomina 6 then forces both to 0.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else


                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total


                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0

                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch excep As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' 54D changes only when captured.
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
        Catch excep As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured 55 takes Cap1. Otherwise deductions 51, 51B and 51C are summed, the worker's basic
    ''' kardex is loaded, and CLS_CONCEPTO.CalculaPensionAlimenticia is given PERC, that sum, 51A,
    ''' 52 and NOGR. Concept 52 must therefore be totalled before this call.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Dim Deducciones As Double

                    Deducciones = .Item("51").Total + .Item("51B").Total + .Item("51C").Total

                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, Deducciones, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)

                End If
            End With
        Catch excep As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & excep.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 56 from the credit type and a day count. A captured amount takes the first
    ''' non-zero Cap, and Tipo_mov_infonavit 1 gives 0. Credit types 1 to 4 are calculated, and any
    ''' other type leaves the total unchanged. No value is returned.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim mCon As CLS_CONCEPTO
        Dim T As CLS_PERIODO
        Dim vTrabajador As CLS_TRABAJADORc
        Dim Salario_Minimo As Double
        Dim Dias_Laborados As Double

        Dim dRows As DataRow()
        Dim fraccion As Double
        Dim ninfonavit As Integer
        Dim varNotacion As Double

        Try
            T = mPERIODO
            vTrabajador = mTRABAJADOR
            ' This divisor turns a fixed monthly amount into a daily one for credit type 2: 30 for
            ' category C, otherwise the days in the starting month. Example: ValorCredito 900,
            ' category C, 15 days gives 900 / 30 * 15 = 450. Type 3 replaces the variable with a
            ' daily wage.
            Salario_Minimo = IIf(vTrabajador.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(T.FechaInicial.Year, T.FechaInicial.Month))

            Dim tiene_ndom As Integer

            tiene_ndom = 0
            ' Same extra-day rule as in d_52_Imss, except that it does not check the operation.
            If DateTime.DaysInMonth(T.FechaInicial.Year, T.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And vTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                tiene_ndom = 1
            End If

            mCon = mCONCEPTOS("56")
            '*************************************
            If mCon.Capturado Then
                If mCon.Cap1 <> 0 Then
                    mCon.Total = mCon.Cap1
                ElseIf mCon.Cap2 <> 0 Then
                    mCon.Total = mCon.Cap2
                ElseIf mCon.Cap3 <> 0 Then
                    mCon.Total = mCon.Cap3
                Else
                    mCon.Total = 0
                End If
            ElseIf mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                mCon.Total = 0
            Else

                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    ' In proportional mode the days start from DiasCalculoInfonavit. Each absence
                    ' row of type F, O, P, R or S and each incapacity row of type I, M or T counts
                    ' as one day off. Only rows from the credit start to the period end count, and
                    ' the result is floored at 0. Quotes in the worker key are doubled so the
                    ' Select filter parses.
                    If mTRABAJADOR.InfonavitProporcional Then
                        Dim mSql As String

                        Dim dRowsFALTAS As DataRow()
                        'Faltas segun articulo 34 Ley infonavit
                        Dias_Laborados = mTRABAJADOR.DiasCalculoInfonavit
                        mSql = "(cve146='" & vTrabajador.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(vTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(T.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        dRowsFALTAS = MOD_TABLAS.gdtFALTAS.Select(mSql)
                        ninfonavit = dRowsFALTAS.Length

                        Dim dRowsINCAPs As DataRow()
                        mSql = "(CLAVE_TRABAJADOR='" & vTrabajador.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(vTrabajador.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(T.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        dRowsINCAPs = MOD_TABLAS.gdtINCAPACIDADES.Select(mSql)

                        ninfonavit = ninfonavit + dRowsINCAPs.Length
                        Dias_Laborados = Dias_Laborados - ninfonavit
                        If Dias_Laborados <= 0 Then
                            Dias_Laborados = 0
                        End If

                    Else

                        ' Otherwise the days are DNOM + DVAC + DIASC + DPEND + SEPD plus the extra
                        ' day.
                        Dias_Laborados = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        Dias_Laborados = Dias_Laborados + tiene_ndom

                    End If

                    '///////REVISION DE TIPO DE CREDITO Y CALCULO

                    'SISTEMA PORCENTUAL 1= INFONAVIT O FOVISSSTE

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                        ' Types 1 and 4 are percentage credits. Credits granted up to 30/1/1998
                        ' take their percentage from the discount table. Later credits use
                        ' ValorCredito directly as the percentage.
                        If vTrabajador.FechaOtorgamiento <= "30/1/1998" Then
                            '' ANTERIOR A LA FECHA 30/1/1998
                            Dim valor_uma As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' sbi expresses the integrated salary in multiples of the UMA or
                            ' minimum wage, as chosen by concept 56's AplicaUma. Example: salary
                            ' 350 and value 100 give 3.5.
                            Dim sbi = vTrabajador.SueldoIntegrado / valor_uma    'es lo mismo que antes decía: BaseInfonavit

                            ' The matching bracket satisfies lower < sbi <= upper. A ValorCredito
                            ' of 20, 25 or 30 reads that column, and any other value is used as
                            ' is. If no bracket matches, fraccion stays 0 and the total is 0.
                            dRows = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & sbi & " AND Rango_superior >= " & sbi)
                            If dRows.Length > 0 Then
                                If vTrabajador.ValorCredito = 20 Then
                                    fraccion = dRows(0).Item("20%")
                                ElseIf vTrabajador.ValorCredito = 25 Then
                                    fraccion = dRows(0).Item("25%")
                                ElseIf vTrabajador.ValorCredito = 30 Then
                                    fraccion = dRows(0).Item("30%")
                                Else
                                    fraccion = mTRABAJADOR.ValorCredito
                                End If

                            End If

                        Else
                            'DESPUES DE LA FECHA 30/1/1998
                            fraccion = mTRABAJADOR.ValorCredito
                        End If
                        ' Example: fraccion 20, integrated salary 350 and 15 days give 20 * 350 *
                        ' 15 / 100 = 1050.
                        mCon.Total = fraccion * (mTRABAJADOR.SueldoIntegrado * Dias_Laborados) / 100
                        varNotacion = mTRABAJADOR.SueldoIntegrado    'este es el salario integrado
                        varNotacion = fraccion / 100     ' este es el porcentaje o la fraccion de descuento

                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        'SISTEMA DE CUOTAS FIJA


                        'VALORCREDITO TIENE PESOS FIJOS
                        mCon.Total = mTRABAJADOR.ValorCredito / Salario_Minimo * Dias_Laborados

                        varNotacion = mTRABAJADOR.ValorCredito / 30    'Valor Salario Diario

                    ElseIf mTRABAJADOR.TipoCredito = 3 Then    'SISTEMA POR SALARIOS MINIMOS
                        '------------------------------------------------------
                        If gPARAMS02.FactorSubcidio > 0 Then
                            ' For type 3 with a positive FactorSubcidio, the total is Factor *
                            ' ValorCredito * 2 / Dias_Bim * days. Example: factor 100,
                            ' ValorCredito 10, Dias_Bim 61 and 15 days give about 491.80. Factor
                            ' is an Object, so the multiplication is late-bound.
                            Dim Factor As Object = gPARAMS02.FactorSubcidio
                            mCon.Total = Factor * mTRABAJADOR.ValorCredito * 2 / T.Dias_Bim * Dias_Laborados

                            varNotacion = CDbl(Factor * mTRABAJADOR.ValorCredito) / 30    'Valor Salario Diario

                        Else    'NO HAY "A"(sbc89 no cambian) 
                            ' With no positive factor, the same formula uses the UMA or minimum
                            ' wage, chosen by concept 56's AplicaUma, in place of Factor.
                            Salario_Minimo = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mCon.Total = Salario_Minimo * mTRABAJADOR.ValorCredito * 2 / T.Dias_Bim * Dias_Laborados

                            varNotacion = (Salario_Minimo * mTRABAJADOR.ValorCredito) / 30    'Valor Salario Diario

                        End If

                    End If

                End If

            End If

        Catch excep As Exception

            ' The message names the concept. Totals written before the failure stay in the
            ' collection.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & excep.Message)
        End Try


    End Function

    ''' <summary>
    ''' 56B changes only when captured.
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
        Catch excep As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & excep.Message)
        End Try

    End Function
    ''' <summary>
    ''' No Capturado check is made here. The first non-zero of Cap1, Cap2 and Cap3 becomes the
    ''' total, and if all three are zero the existing total is kept.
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
        Catch excep As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & excep.Message)
        End Try
    End Function
End Class
