' Computes payroll deduction concepts 52 through 56B for one worker, each method reading and
' writing entries in a shared concept collection keyed by concept code. Most methods follow one
' pattern: when a concept is marked Capturado, a manually entered Cap value becomes its Total;
' otherwise a formula or a copy of another concept's Total is used, or the Total is left as it
' was. Order matters because the methods read each other's results. d_52 writes both 52 and 52A,
' d_53D reads 53, d_54 reads 42, and d_55 reads 52 and the 51 group, so each of these sees
' whatever those Totals hold at call time. The two formula methods, d_52 and d_56, take rates,
' limits and event rows from global tables and from gPARAMS02. Each method catches any exception
' and shows it in a message box, so concepts updated before the error keep their new values.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept 52 from the worker's integrated salary, day counts taken from concepts in
    ''' mCONCEPTOS and mANUALES, and the newest rate row in dbPORCIMSS. It also sets 52A to the two
    ''' cesantia parts of that total.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String) As Object

        Try

            Dim Concepto_52 As CLS_CONCEPTO

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mMAN As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim dFaltas As Integer
            Dim dFaltasPeriodo As Integer
            Dim dPENDIENTE As Integer
            Dim iDiaSemana As Integer

            Dim umad As Double

            ' umad is UMA_Diario when concept 52 has AplicaUma "SI", otherwise SalarioMinimoDf; it
            ' sets the floor for Excedente and the two salary caps below.
            umad = IIf(mCON.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim diasMes As Integer

            Dim gdrPORCIMSS As DataRow()
            Dim ROW_PORCIMSS As DataRow

            Dim porcEmpEnfermedadMatGeneral As Double
            Dim porcEmpEnfermedadMatFijo As Double
            Dim porcEmpInvalidezyVidaGeneral As Double
            Dim porcEmpCesantiaVejezGeneral As Double
            Dim porcEmpCesantiaVejezSmgdf As Double

            Dim UMA As Double

            Dim LimiteSMGDF_EnfMat As Integer
            Dim ExcedenteUMA_EnfMat As Integer

            UMA = IIf(mCON.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'DIAS DEL MES
            diasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            dFaltas = mMAN.Item("DAUS").AcumuladoMensual
            dFaltas = dFaltas - (mMAN.Item("DINCAP").AcumuladoMensual + mMAN.Item("DIASM").AcumuladoMensual + mMAN.Item("DIAST").AcumuladoMensual)

            If iDiaSemana >= 7 Then
                dFaltas = dFaltas - 7
            Else
                dFaltas = 0
            End If

            ' dFaltasPeriodo is this period's DAUS minus its DINCAP, DIASM and DIAST and is not
            ' clamped. It is subtracted only from the two cesantia day counts, so a negative value
            ' (more incapacity days than absences) adds days there.
            dFaltasPeriodo = mCON.Item("DAUS").Total
            dFaltasPeriodo = dFaltasPeriodo - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)

            dFaltas = dFaltas + dFaltasPeriodo

            dFaltas = IIf(dFaltas < 0, 0, dFaltas)

            ' Base days for every component are this period's DVIG plus DPEND.
            dPENDIENTE = mCON.Item("DVIG").Total + mCON.Item("DPEND").Total

            Dim DIAS_ADICIONA_QUINCENA_50 As Integer = 0
            ' One extra day is added only for a 31-day month when the period category begins with
            ' Q or M, the period closes the month, CategoriaFactor is "C", PagoConfianza is on and
            ' operacion is "N". For example, a qualifying period with DVIG 15 and DPEND 0 gives 16
            ' base days.
            If diasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRA.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                DIAS_ADICIONA_QUINCENA_50 = 1
            End If

            Concepto_52 = mCONCEPTOS.Item("52")

            dPENDIENTE = dPENDIENTE + DIAS_ADICIONA_QUINCENA_50

            Dim dias_incapacidades_iniciales As Integer

            ' The first three day counts are identical: base days minus this period's DINCAP,
            ' DIASM and DIAST totals. Each one feeds one of Excedente, Prestacion and Pensionado.
            dias_incapacidades_iniciales = dPENDIENTE - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)

            Dim dias_incapacidades_iniciales_falta As Integer

            dias_incapacidades_iniciales_falta = dPENDIENTE - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)

            Dim dias_incapacidades_iniciales2 As Integer

            dias_incapacidades_iniciales2 = dPENDIENTE - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)

            Dim dias_cesantia_uma As Integer

            ' The cesantia day counts also subtract the period's net absences. For example, 16
            ' base days, 2 incapacity days and 1 net absence give 13 days here, against 14 for the
            ' first three components.
            dias_cesantia_uma = dPENDIENTE - dFaltasPeriodo - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)

            Dim dias_cesantia As Integer

            dias_cesantia = dPENDIENTE - dFaltasPeriodo - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)

            ' Negative day counts are clamped to zero, so a component becomes zero rather than
            ' negative.
            dias_incapacidades_iniciales = IIf(dias_incapacidades_iniciales < 0, 0, dias_incapacidades_iniciales)

            dias_incapacidades_iniciales_falta = IIf(dias_incapacidades_iniciales_falta < 0, 0, dias_incapacidades_iniciales_falta)

            dias_incapacidades_iniciales2 = IIf(dias_incapacidades_iniciales2 < 0, 0, dias_incapacidades_iniciales2)

            dias_cesantia_uma = IIf(dias_cesantia_uma < 0, 0, dias_cesantia_uma)

            dias_cesantia = IIf(dias_cesantia < 0, 0, dias_cesantia)

            ' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or zero if all
            ' three are zero; 52A is not touched in this branch.
            If Concepto_52.Capturado = True Then
                If Concepto_52.Cap1 <> 0 Then
                    Concepto_52.Total = Concepto_52.Cap1
                ElseIf Concepto_52.Cap2 <> 0 Then
                    Concepto_52.Total = Concepto_52.Cap2
                ElseIf Concepto_52.Cap3 <> 0 Then
                    Concepto_52.Total = Concepto_52.Cap3
                Else
                    Concepto_52.Total = 0
                End If
            ElseIf mTRA.SueldoDiario < (gPARAMS02.SalarioMinimoDf * (1 + (4.52 / 100))) Then
                mCON.Item("52").Total = 0
            Else

                Dim Dias_Adicionales As Double
                Dias_Adicionales = (mCON.Item("DVAC").Total * mCON.Item("21").Total + mCON.Item("30").Total) / 365

                Dim DIAS_PBP_MINIMO As Double

                DIAS_PBP_MINIMO = (mCON.Item("10").Total + mCON.Item("19").Total + mCON.Item("18").Total + mCON.Item("17").Total + mCON.Item("45").Total) / dPENDIENTE

                Dim salarioIntegradoTrabaja As Double
                salarioIntegradoTrabaja = mTRA.SueldoIntegrado

                ' Rates come from the dbPORCIMSS row with the latest FECHA not after the current
                ' moment. If no row qualifies, every rate and limit stays zero, so each component
                ' and both totals come out zero.
                gdrPORCIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If gdrPORCIMSS.Length > 0 Then
                    ROW_PORCIMSS = gdrPORCIMSS(0)
                    ' Null columns read as zero. Option Strict Off lets the Object from IIf and
                    ' the DataRow fields convert implicitly into the Double and Integer locals.
                    porcEmpEnfermedadMatGeneral = IIf((Not IsDBNull(ROW_PORCIMSS("cpt"))), ROW_PORCIMSS("cpt"), 0)
                    porcEmpEnfermedadMatFijo = IIf((Not IsDBNull(ROW_PORCIMSS("pdt"))), ROW_PORCIMSS("pdt"), 0)
                    porcEmpInvalidezyVidaGeneral = IIf((Not IsDBNull(ROW_PORCIMSS("crpt"))), ROW_PORCIMSS("crpt"), 0)
                    porcEmpCesantiaVejezGeneral = IIf((Not IsDBNull(ROW_PORCIMSS("ivt"))), ROW_PORCIMSS("ivt"), 0)
                    porcEmpCesantiaVejezSmgdf = IIf((Not IsDBNull(ROW_PORCIMSS("cvt"))), ROW_PORCIMSS("cvt"), 0)
                    LimiteSMGDF_EnfMat = IIf((Not IsDBNull(ROW_PORCIMSS("cvst"))), ROW_PORCIMSS("cvst"), 0)
                    ExcedenteUMA_EnfMat = IIf((Not IsDBNull(ROW_PORCIMSS("ivst"))), ROW_PORCIMSS("ivst"), 0)
                End If

                Dim Excedente As Double
                Dim Prestacion As Double
                Dim Pensionado As Double
                Dim Cesantia As Double
                Dim CesantiaUMA As Double

                ' Excedente charges only the part of the integrated salary above three times umad.
                ' For example, salary 500, umad 100, rate 1.1 and 14 days give (500 - 300) × 0.011
                ' × 14 = 30.8; a salary under 300 is clamped to zero just below.
                Excedente = (salarioIntegradoTrabaja - umad * 3) * (porcEmpEnfermedadMatGeneral / 100) * dias_incapacidades_iniciales

                If Excedente < 0 Then
                    Excedente = 0
                End If

                ' Prestacion and Pensionado apply their rates to the full integrated salary times
                ' their day counts.
                Prestacion = salarioIntegradoTrabaja * (porcEmpEnfermedadMatFijo / 100) * dias_incapacidades_iniciales_falta

                Pensionado = salarioIntegradoTrabaja * (porcEmpInvalidezyVidaGeneral / 100) * dias_incapacidades_iniciales2

                ' The salary base for CesantiaUMA is capped at ExcedenteUMA_EnfMat times umad.
                ' With umad 100 and a limit of 25, a salary of 3000 is charged as 2500 and a
                ' salary of 2000 as itself. The Cesantia block below caps the same way, using
                ' LimiteSMGDF_EnfMat and its own rate.
                If mTRA.SueldoIntegrado >= (ExcedenteUMA_EnfMat * umad) Then
                    CesantiaUMA = umad * ExcedenteUMA_EnfMat * (porcEmpCesantiaVejezGeneral / 100) * dias_cesantia_uma
                Else
                    CesantiaUMA = mTRA.SueldoIntegrado * (porcEmpCesantiaVejezGeneral / 100) * dias_cesantia_uma
                End If

                If mTRA.SueldoIntegrado >= (LimiteSMGDF_EnfMat * umad) Then
                    Cesantia = umad * LimiteSMGDF_EnfMat * (porcEmpCesantiaVejezSmgdf / 100) * dias_cesantia
                Else
                    Cesantia = mTRA.SueldoIntegrado * (porcEmpCesantiaVejezSmgdf / 100) * dias_cesantia
                End If


                If Excedente < 0 Then
                    Excedente = 0
                End If

                ' 52 is the sum of all five components, and 52A repeats the two cesantia parts, so
                ' 52A is a share of 52 rather than an addition to it.
                mCON.Item("52").Total = Excedente + Prestacion + Pensionado + CesantiaUMA + Cesantia

                mCON.Item("52A").Total = CesantiaUMA + Cesantia
            End If


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Leaves 52A as d_52 set it unless 52A is captured, in which case Cap1 replaces it. In both
    ''' cases Exento and Gravado are reset to zero.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' Concept 52D has no formula: a captured Cap1 becomes its Total, otherwise the Total is left
    ''' as it was, and its Exento and Gravado are zeroed in either case.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' Keeps 53 and 45 equal. A captured Cap1 is written into both; otherwise 53 copies the current
    ''' Total of 45, so 45 needs to hold its final value before this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Same captured-only pattern as 52D, applied to 53A, including the zeroing of Exento and
    ''' Gravado.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    ''' 53B changes only when captured, taking Cap1; otherwise its Total is untouched.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Same as 53B, applied to 53C; Exento and Gravado are not touched here.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' A captured Cap1 wins. Otherwise 53D is set only for company "002" on a month-end period with
    ''' TipoFactor SPA, SNA or SMB, to 0.1 percent of the current Total of 53 (a 53 of 2000 gives
    ''' 2). Any other worker keeps the prior 53D Total.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCALC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            If mCALC.Item("53D").Capturado = True Then
                mCALC.Item("53D").Total = mCALC.Item("53D").Cap1
            Else
                If mTRA.ClaveCompania.Trim = "002" And mPER.IsMesFin = True And (mTRA.TipoFactor.Trim = "SPA" Or mTRA.TipoFactor.Trim = "SNA" Or mTRA.TipoFactor.Trim = "SMB") Then
                    mCALC.Item("53D").Total = (mCALC.Item("53").Total * 0.001)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills 54 and its copy 54A. A captured non-zero Cap1 goes into both, while a captured zero
    ''' Cap1 leaves both unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS


                Dim mPER As CLS_PERIODO = mPERIODO
                If .Item("54").Capturado = True Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1

                    End If
                Else
                    ' When not captured, both copy concept 42's current Total, and then TipoNomina
                    ' 6 overrides them with zero.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    If mPER.TipoNomina = 6 Then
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
    ''' 54D takes Cap1 only when captured; otherwise its Total is untouched.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' A captured Cap1 wins. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, which is fed the PERC, 51A, 52 and NOGR totals as
    ''' they stand plus the combined 51 group. LoadKardexBasico is called on the worker just before
    ''' that call.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            If mCON.Item("55").Capturado = True Then
                mCON.Item("55").Total = mCON.Item("55").Cap1
            Else
                ' The three 51 concepts are passed as one amount; for example, 51 of 100, 51B of
                ' 20 and 51C of 0 give 120.
                Dim Total_51 As Double = (mCON.Item("51").Total + mCON.Item("51B").Total + mCON.Item("51C").Total)
                mTRA.LoadKardexBasico()
                mCON.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRA.ClaveCompania, mTRA.Clave, mPER.TipoNomina, mPER.Clave, mCON.Item("PERC").Total, Total_51, mCON.Item("51A").Total, mCON.Item("52").Total, 0, 0, 0, 0, 0, 0, mCON.Item("NOGR").Total)

            End If
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 56 from the worker's credit settings. Tipo_mov_infonavit 1 forces zero. TipoCredito
    ''' 1 and 4 use a percentage of integrated salary, 2 a monthly amount pro-rated by days, and 3 a
    ''' multiple of a bimonthly base; any other TipoCredito leaves the Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim Concepto_56 As CLS_CONCEPTO
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

            Dim dVSM As Double
            Dim dias_calculo_credito As Double
            Dim dias_mes_credito As Double

            Dim NumerosivoVeces As Double

            Dim porcentaje_reem As Double = 0


            Dim DIAS_ADICIONA_QUINCENA_50 As Integer = 0

            ' Workers with CategoriaFactor "C" use a 30-day month for the TipoCredito 2
            ' pro-rating; others use the calendar days of the period's starting month.
            dias_mes_credito = IIf(mTRA.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month))

            ' Same extra-day rule as in d_52 but without the operacion check; the extra day is
            ' added only on the non-proportional path.
            If DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRA.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                DIAS_ADICIONA_QUINCENA_50 = 1
            End If

            Concepto_56 = mCONCEPTOS.Item("56")

            If Concepto_56.Capturado Then
                If Concepto_56.Cap1 <> 0 Then
                    Concepto_56.Total = Concepto_56.Cap1
                ElseIf Concepto_56.Cap2 <> 0 Then
                    Concepto_56.Total = Concepto_56.Cap2
                ElseIf Concepto_56.Cap3 <> 0 Then
                    Concepto_56.Total = Concepto_56.Cap3
                Else
                    Concepto_56.Total = 0
                End If
            Else
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        Dim sSQL As String
                        Dim drFALTAS() As DataRow
                        Dim iCONTA As Integer

                        ' Proportional credits start from DiasCalculoInfonavit and subtract one
                        ' day per row of absences (types F, O, P, R, S) and of incapacities (types
                        ' I, M, T). Only rows dated from FechaIniciaCredito through the period's
                        ' FechaFinal count, and the result is floored at zero; for example, 15
                        ' days with 2 such rows gives 13.
                        If mTRABAJADOR.InfonavitProporcional Then

                            dias_calculo_credito = mTRABAJADOR.DiasCalculoInfonavit

                            'faltas
                            sSQL = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTRA.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            ' The worker key has its single quotes doubled so it stays inside the
                            ' filter's string literal, and the dates are written into the filter
                            ' as dd/MM/yyyy.
                            drFALTAS = gdtFALTAS.Select(sSQL)
                            iCONTA = drFALTAS.Length

                            'incapacidades
                            sSQL = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTRA.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            drFALTAS = gdtINCAPACIDADES.Select(sSQL)
                            iCONTA += drFALTAS.Length

                            dias_calculo_credito = dias_calculo_credito - iCONTA

                            If dias_calculo_credito <= 0 Then
                                dias_calculo_credito = 0
                            End If

                        Else
                            ' Otherwise the days are this period's DNOM, DVAC, DIASC, DPEND and
                            ' SEPD totals plus the possible extra day.
                            dias_calculo_credito = (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total)

                            dias_calculo_credito = dias_calculo_credito + DIAS_ADICIONA_QUINCENA_50

                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Credits granted on or before the cutoff in the code look up their
                            ' percentage in gdtDESCUENTOsINFONAVIT by the salary's multiple of
                            ' dVSM. Later credits use ValorCredito directly as the percentage.
                            If DateTime.Compare(mTRA.FechaOtorgamiento, "30/1/1998") <= 0 Then

                                dVSM = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                NumerosivoVeces = mTRA.SueldoIntegrado / dVSM

                                ' The matched row satisfies Rango_inferior < multiple <=
                                ' Rango_superior; for example, a salary of 450 against a dVSM of
                                ' 100 gives a multiple of 4.5. ValorCredito 20, 25 or 30 selects
                                ' that column and any other value is used as is. With no matching
                                ' row the percentage stays zero, so 56 becomes zero.
                                Dim drTABLA_INFONAVIT_() As DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & NumerosivoVeces & " AND Rango_superior >= " & NumerosivoVeces)
                                If drTABLA_INFONAVIT_.Length > 0 Then

                                    If mTRA.ValorCredito = 20 Then
                                        porcentaje_reem = drTABLA_INFONAVIT_(0)("20%")
                                    ElseIf mTRA.ValorCredito = 25 Then
                                        porcentaje_reem = drTABLA_INFONAVIT_(0)("25%")
                                    ElseIf mTRA.ValorCredito = 30 Then
                                        porcentaje_reem = drTABLA_INFONAVIT_(0)("30%")
                                    Else
                                        porcentaje_reem = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                porcentaje_reem = mTRABAJADOR.ValorCredito
                            End If

                            ' For example, a 20 percent rate, an integrated salary of 400 and 15
                            ' days give 20 × 400 × 15 / 100 = 1200.
                            Concepto_56.Total = (porcentaje_reem * (mTRABAJADOR.SueldoIntegrado * dias_calculo_credito)) / 100

                            Dim salario_diario_int As Double = mTRABAJADOR.SueldoIntegrado * (porcentaje_reem / 100)

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' ValorCredito is a monthly amount pro-rated by days; for example, 600
                            ' over a 30-day month for 15 days gives 300.
                            Concepto_56.Total = ((mTRABAJADOR.ValorCredito) / dias_mes_credito) * dias_calculo_credito

                            Dim salario_diario As Double = (mTRABAJADOR.ValorCredito) / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then


                            ' A positive FactorSubcidio replaces the UMA or minimum-wage base. The
                            ' base times ValorCredito is doubled, spread over the period's
                            ' Dias_Bim and multiplied by the days; for example, factor 100,
                            ' ValorCredito 3, Dias_Bim 60 and 15 days give 100 × 3 × 2 / 60 × 15 =
                            ' 150.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim porcentaje_sub As Double
                                porcentaje_sub = gPARAMS02.FactorSubcidio
                                Concepto_56.Total = porcentaje_sub * mTRABAJADOR.ValorCredito * 2 / mPER.Dias_Bim * dias_calculo_credito

                                Dim salario_diario As Double = (porcentaje_sub) * mTRABAJADOR.ValorCredito / 30
                            Else

                                Dim VSM As Double = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Concepto_56.Total = VSM * mTRABAJADOR.ValorCredito * 2 / mPER.Dias_Bim * dias_calculo_credito
                                Dim salario_diario As Double = (VSM) * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If
                    End If
                Else
                    Concepto_56.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 56B takes Cap1 only when captured; otherwise its Total is untouched.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
    ''' Unlike the other concepts, 56A ignores Capturado. The first non-zero of Cap1, Cap2 and Cap3
    ''' becomes its Total, and when all three are zero the Total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function


End Class
