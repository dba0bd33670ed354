' Computes payroll deduction amounts for one worker and one period. Each function writes the Total
' of its own keyed entry in the concept collection passed in; one also writes Saldo. Most
' functions first use a hand-captured amount (the Capturado flag and Cap1 to Cap3). Otherwise they
' apply a formula built from worker fields, the global parameters in gPARAMS02 and global
' DataTables of absences, incapacities and discount ranges. Several formulas read totals produced
' by other concepts (DVIG, DPEND, DVAC, DPXP, and 56 for 56B), so those must be calculated first.
' Results reach the caller only through the collection, and any exception is shown in a message
' box instead of being raised.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.CFDI
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO
#Region "CALCULO DE FOMULAS FALTANTES WELDETEC"
    ''' <summary>
    ''' Computes concept 56 from the worker's credit type. A captured amount always wins. When
    ''' Tipo_mov_infonavit is 1, or when no branch below matches, Total is not assigned and keeps
    ''' whatever value it held before the call.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTrabtemp = mTRABAJADOR
            Dim mCONCEPTOStemp = mCONCEPTOS

            Dim mperiodotemp = mPERIODO
            Dim dblDiasPeriodo = mperiodotemp.Dias
            Dim dblDiasDelMesActual As Double = System.DateTime.DaysInMonth(mperiodotemp.FechaInicial.Year, mperiodotemp.FechaInicial.Month)
            Dim DiasPeriodo As Double
            Dim proVSM, ValorDesCredito As Double
            Dim FactorSubsidio As Double
            ValorDesCredito = 0

            ' Worked days minus vacation days. Credit type 2 (when granted inside the period) and
            ' the final credit branch replace this with a day count that starts at the credit's
            ' own date.
            DiasPeriodo = mTrabtemp.DiasTrabajados - mCONCEPTOStemp.Item("DVAC").Total

            ' CInt rounds to the nearest whole number and sends halves to the even neighbour, so a
            ' DVIG total of 14.5 becomes 14 and 15.5 becomes 16.
            Dim DVIG = CInt(mCONCEPTOStemp.Item("DVIG").Total)

            ' Cap1 is copied even when it is zero, so a captured zero cancels the formula.
            If mCONCEPTOStemp("56").Capturado = True Then
                mCONCEPTOStemp("56").Total = mCONCEPTOStemp("56").Cap1
            ElseIf Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                ' Quotes in the key are doubled so the DataTable filter expression stays valid.
                ' Dates are written as yyyy-MM-dd so the filter reads them the same on any culture.
                Dim Filtros_Faltas = "(cve146='" & Replace(mTrabtemp.Clave, "'", "''") & "') and (fha194>='" & Format(mperiodotemp.FechaCorteInicial, "yyyy-MM-dd") _
                                    & "' and fha194<='" & Format(mperiodotemp.FechaCorteFinal, "yyyy-MM-dd") _
                                    & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                ' Every matching row counts as one day. A row matches when it has the worker's
                ' key, a fha194 date inside the period's cut dates and one of the four tipo codes.
                Dim FaltasSellected = gdtFALTAS.Select(Filtros_Faltas)
                Dim Numero_Faltas_Sin_Sueldo = FaltasSellected.Length

                Filtros_Faltas = "(CLAVE_TRABAJADOR = '" & Replace(mTrabtemp.Clave, "'", "''") & "') and (fecha>='" & Format(mperiodotemp.FechaCorteInicial, "yyyy-MM-dd") _
                        & "' and fecha<='" & Format(mperiodotemp.FechaCorteFinal, "yyyy-MM-dd") & "')"
                ' Incapacities are counted the same way, one per row, from a table with different
                ' column names for the worker key and the date.
                FaltasSellected = gdtINCAPACIDADES.Select(Filtros_Faltas)
                Dim Numero_Incapacidades = FaltasSellected.Length

                ' True when the last movement is A or R and its date falls inside the period.
                Dim Periodoaplicable = (mTrabtemp.UltimoMovimiento = "A" Or mTrabtemp.UltimoMovimiento = "R") And (mTrabtemp.FechaUltimoMov >= mperiodotemp.FechaInicial And mTrabtemp.FechaUltimoMov <= mperiodotemp.FechaFinal)
                ' Types 1 and 4 charge a percentage of the integrated daily salary over the
                ' period's days.
                If mTrabtemp.TipoCredito = 1 Or mTrabtemp.TipoCredito = 4 Then '30 de enero de 1998

                    ' Credits granted on or before this fixed date take their percentage from the
                    ' discount table. Later credits use ValorCredito directly as the percentage.
                    If mTrabtemp.FechaOtorgamiento <= #1/30/1998# Then  'FORMULA DEL VSM

                        ' The base is the daily UMA when the concept's AplicaUma is "SI", and the
                        ' minimum wage otherwise.
                        proVSM = CDbl(IIf(mCONCEPTOStemp.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) 'Calculo VSM
                        ' Expresses the integrated salary as a multiple of the base; for example,
                        ' 600 / 200 gives 3.
                        Dim Salario = mTrabtemp.SueldoIntegrado / proVSM
                        'En las tablas vigentes a partir del 1° de febrero de 2015 encontrarás las cifras de 
                        'amortizaciones que corresponden a los días 25, 26 y 27 del mes de enero de 2015. 
                        Dim row_tablas_creditos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Salario & " AND Rango_superior >= " & Salario)
                        ' When no range row matches, ValorDesCredito stays 0 and the resulting
                        ' total is 0.
                        If row_tablas_creditos.Length > 0 Then
                            ' A ValorCredito of 20, 25 or 30 selects that column of the matched
                            ' row. Any other value is used as the percentage itself.
                            If mTrabtemp.ValorCredito = 20 Then
                                ValorDesCredito = row_tablas_creditos(0).Item("20%")
                            ElseIf mTrabtemp.ValorCredito = 25 Then
                                ValorDesCredito = row_tablas_creditos(0).Item("25%")
                            ElseIf mTrabtemp.ValorCredito = 30 Then
                                ValorDesCredito = row_tablas_creditos(0).Item("30%")
                            Else
                                ValorDesCredito = mTrabtemp.ValorCredito
                            End If
                        End If
                        ' Percent × integrated salary × days / 100, where days = DVIG + DPEND +
                        ' DVAC + DPXP. For example, 25 × 400 × 15 / 100 = 1500.
                        mCONCEPTOStemp("56").Total = ((ValorDesCredito * (mTrabtemp.SueldoIntegrado * (DVIG + mCONCEPTOStemp.Item("DPEND").Total + mCONCEPTOStemp.Item("DVAC").Total + mCONCEPTOStemp.Item("DPXP").Total))) / 100)
                    Else
                        mCONCEPTOStemp("56").Total = ((mTrabtemp.ValorCredito * (mTrabtemp.SueldoIntegrado * (DVIG + mCONCEPTOStemp.Item("DPEND").Total + mCONCEPTOStemp.Item("DVAC").Total + mCONCEPTOStemp.Item("DPXP").Total))) / 100)
                    End If

                ElseIf mTrabtemp.TipoCredito = 2 Then

                    ' Type 2 turns a bimonthly amount into a daily one (ValorCredito × 2 /
                    ' Dias_Bim). For example, 1000 × 2 / 61 ≈ 32.79 per day, and 15 days give
                    ' about 491.80. If the credit was granted after the period ends, neither
                    ' branch runs and Total is unchanged.
                    If mTrabtemp.FechaOtorgamiento < mperiodotemp.FechaInicial Then

                        mCONCEPTOStemp("56").Total = (mTrabtemp.ValorCredito * 2 / mperiodotemp.Dias_Bim * (DVIG + mCONCEPTOStemp.Item("DPEND").Total + mCONCEPTOStemp.Item("DVAC").Total + mCONCEPTOStemp.Item("DPXP").Total))

                    ElseIf mTrabtemp.FechaOtorgamiento >= mperiodotemp.FechaInicial And mTrabtemp.FechaOtorgamiento <= mperiodotemp.FechaFinal Then
                        ' Counts both ends of the range: a grant on the 10th with a period ending
                        ' on the 15th gives 6 days.
                        DiasPeriodo = DateDiff(DateInterval.Day, CDate(mTrabtemp.FechaOtorgamiento), CDate(mperiodotemp.FechaFinal)) + 1

                        ' The counts are reset and recounted from the grant date onward, so
                        ' absences before the credit existed are not subtracted.
                        Numero_Faltas_Sin_Sueldo = 0
                        Numero_Incapacidades = 0

                        Filtros_Faltas = "(cve146='" & Replace(mTrabtemp.Clave, "'", "''") & "') and (fha194>='" & Format(mTrabtemp.FechaOtorgamiento, "dd/MM/yyyy") _
                            & "' and fha194<='" & Format(mperiodotemp.FechaCorteFinal, "dd/MM/yyyy") _
                            & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        FaltasSellected = gdtFALTAS.Select(Filtros_Faltas)
                        Numero_Faltas_Sin_Sueldo = FaltasSellected.Length

                        Filtros_Faltas = "(CLAVE_TRABAJADOR = '" & Replace(mTrabtemp.Clave, "'", "''") & "') and (fecha>='" & Format(mTrabtemp.FechaOtorgamiento, "dd/MM/yyyy") _
                        & "' and fecha<='" & Format(mperiodotemp.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        FaltasSellected = gdtINCAPACIDADES.Select(Filtros_Faltas)
                        Numero_Incapacidades = FaltasSellected.Length

                        ' Only days from the grant date to the period end that had no absence or
                        ' incapacity remain.
                        DiasPeriodo -= (Numero_Incapacidades + Numero_Faltas_Sin_Sueldo)

                        Dim ValorDiario As Double = mTRABAJADOR.ValorCredito * 2 / mperiodotemp.Dias_Bim  'Duda de este elemento
                        ' This branch adds pending and vacation days to the counted days. It does
                        ' not add DPXP, and it uses the counted days in place of DVIG.
                        mCONCEPTOStemp("56").Total = (ValorDiario * (DiasPeriodo + mCONCEPTOStemp.Item("DPEND").Total + mCONCEPTOStemp.Item("DVAC").Total))
                    End If
                ElseIf mTrabtemp.TipoCredito = 3 Then 'MODIFICACION PARA GENERAR DESCUENTOS INFONAVIT A ASM6 27 NOVIEMBRE 2018
                    ' When a positive subsidy factor is configured, the type-2 style daily amount
                    ' is scaled by it. For example, a factor of 1.1 with 1000 × 2 / 61 gives about
                    ' 36.07 per day.
                    If gPARAMS02.FactorSubcidio > 0 Then
                        FactorSubsidio = gPARAMS02.FactorSubcidio

                        Dim ValorDiarioAsm6 As Double = FactorSubsidio * mTRABAJADOR.ValorCredito * 2 / mperiodotemp.Dias_Bim
                        mCONCEPTOStemp("56").Total = (ValorDiarioAsm6 * (DVIG + mCONCEPTOStemp.Item("DPEND").Total + mCONCEPTOStemp.Item("DVAC").Total + mCONCEPTOStemp.Item("DPXP").Total))
                    Else
                        proVSM = CDbl(IIf(mCONCEPTOStemp.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) 'Calculo VSM
                        Dim ValorDiarioAsm6 As Double = FactorSubsidio * mTRABAJADOR.ValorCredito * 2 / mperiodotemp.Dias_Bim
                        mCONCEPTOStemp("56").Total = (ValorDiarioAsm6 * (DVIG + mCONCEPTOStemp.Item("DPEND").Total + mCONCEPTOStemp.Item("DVAC").Total + mCONCEPTOStemp.Item("DPXP").Total))
                    End If

                Else

                    ' Any other credit type is charged only when its start date falls inside the
                    ' period. Otherwise Total is left as it was.
                    If mTrabtemp.FechaIniciaCredito >= mperiodotemp.FechaInicial And mTrabtemp.FechaIniciaCredito <= mperiodotemp.FechaFinal Then

                        ' Same inclusive count as in type 2, starting from the credit start date.
                        DiasPeriodo = DateDiff(DateInterval.Day, CDate(mTrabtemp.FechaIniciaCredito), CDate(mperiodotemp.FechaFinal)) + 1

                        Numero_Faltas_Sin_Sueldo = 0
                        Numero_Incapacidades = 0

                        Filtros_Faltas = "(cve146='" & Replace(mTrabtemp.Clave, "'", "''") & "') and (fha194>='" & Format(mTrabtemp.FechaIniciaCredito, "dd/MM/yyyy") _
                                        & "' and fha194<='" & Format(mperiodotemp.FechaCorteFinal, "dd/MM/yyyy") _
                                        & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        FaltasSellected = gdtFALTAS.Select(Filtros_Faltas)
                        Numero_Faltas_Sin_Sueldo = FaltasSellected.Length


                        Filtros_Faltas = "(CLAVE_TRABAJADOR = '" & Replace(mTrabtemp.Clave, "'", "''") & "') and (fecha>='" & Format(mTrabtemp.FechaIniciaCredito, "dd/MM/yyyy") _
                        & "' and fecha<='" & Format(mperiodotemp.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        FaltasSellected = gdtINCAPACIDADES.Select(Filtros_Faltas)
                        Numero_Incapacidades = FaltasSellected.Length

                        DiasPeriodo -= (Numero_Incapacidades + Numero_Faltas_Sin_Sueldo)

                        Dim ValorDiario As Double = mTRABAJADOR.ValorCredito * 2 / mperiodotemp.Dias_Bim  'Duda de este elemento

                        ' Unlike the type-2 branch, no pending or vacation days are added. Only
                        ' the counted days are multiplied.
                        mCONCEPTOStemp("56").Total = (ValorDiario * DiasPeriodo)

                    End If
                End If
            End If

        Catch ex As Exception
            ' A failure, such as a missing concept key, stops the calculation. Whatever was
            ' assigned before the failure stays in the collection.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first non-zero value among Cap1, Cap2 and Cap3, without checking Capturado. When
    ''' all three are zero, Total keeps its previous value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp.Item("56A").Cap1 <> 0.0 Then
                mCONCEPTOStemp.Item("56A").Total = mCONCEPTOStemp.Item("56A").Cap1
            ElseIf mCONCEPTOStemp.Item("56A").Cap2 <> 0.0 Then
                mCONCEPTOStemp.Item("56A").Total = mCONCEPTOStemp.Item("56A").Cap2
            ElseIf mCONCEPTOStemp.Item("56A").Cap3 <> 0.0 Then
                mCONCEPTOStemp.Item("56A").Total = mCONCEPTOStemp.Item("56A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the housing insurance policy amount, capped per bimester by what the annual
    ''' collection has already accumulated. It depends on concept 56 having been calculated earlier
    ''' for this worker.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mperiodotemp = mPERIODO
            Dim mCONCEPTOStemp = mCONCEPTOS
            Dim mANUALEStemp = mANUALES

            ' When captured, the first non-zero capture is used. When all three are zero, Cap1
            ' (which is zero) sets Total to 0.
            If mCONCEPTOStemp("56B").Capturado = True Then
                If mCONCEPTOStemp("56B").Cap1 <> 0.0 Then
                    mCONCEPTOStemp("56B").Total = mCONCEPTOStemp("56B").Cap1
                ElseIf mCONCEPTOStemp("56B").Cap2 <> 0.0 Then
                    mCONCEPTOStemp("56B").Total = mCONCEPTOStemp("56B").Cap2
                ElseIf mCONCEPTOStemp("56B").Cap3 <> 0.0 Then
                    mCONCEPTOStemp("56B").Total = mCONCEPTOStemp("56B").Cap3
                Else
                    mCONCEPTOStemp("56B").Total = mCONCEPTOStemp("56B").Cap1
                End If

            ElseIf mCONCEPTOStemp.Item("56").Total <> 0.0 Then

                'ELIMINAR EL 50% QUE PAGA EL PATRON DE LAS APORTACIONES 17 DIC 2020
                If mANUALEStemp.Item("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    ' At the end of a bimester and in middle periods, only the remaining
                    ' difference is charged. For example, a policy of 15 with 10 already
                    ' accumulated gives 5. In the first period of a bimester the full policy
                    ' amount is charged.
                    If mperiodotemp.IsBimestreFin Then
                        mCONCEPTOStemp.Item("56B").Total = (gPARAMS02.PolizaSeguroInfonavit - mANUALEStemp("56B").AcumuladoBimestral)
                    ElseIf mperiodotemp.IsBimestreInicio Then
                        mCONCEPTOStemp.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        mCONCEPTOStemp.Item("56B").Total = (gPARAMS02.PolizaSeguroInfonavit - mANUALEStemp("56B").AcumuladoBimestral)
                    End If

                Else
                    ' Once the accumulated amount reaches or exceeds the policy, nothing more is
                    ' charged this bimester.
                    mCONCEPTOStemp.Item("56B").Total = 0 'Se sacaba el 0.5(cincuenta por ciento(INFONAVIT)) esto es si se tuviera con periodicidad bimestral
                End If

            Else

                ' Workers whose concept 56 came out zero pay no insurance.
                mCONCEPTOStemp.Item("56B").Total = 0 'Se sacaba el 0.5(cincuenta por ciento(INFONAVIT)) esto es si se tuviera con periodicidad bimestral

            End If
        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

#Region "Emision SAT"
    ''' <summary>
    ''' Cap1 is used when it is non-zero or when the concept is flagged as captured, even if Cap1 is
    ''' zero. Otherwise Cap2, then Cap3, is used. If all are zero and the concept is not captured,
    ''' Total is unchanged.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp("57").Cap1 <> 0.0 Or mCONCEPTOStemp("57").Capturado Then
                mCONCEPTOStemp("57").Total = mCONCEPTOStemp("57").Cap1
            ElseIf mCONCEPTOStemp("57").Cap2 <> 0.0 Then
                mCONCEPTOStemp("57").Total = mCONCEPTOStemp("57").Cap2
            ElseIf mCONCEPTOStemp("57").Cap3 <> 0.0 Then
                mCONCEPTOStemp("57").Total = mCONCEPTOStemp("57").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Overridable, so a derived class may supply its own rule. When captured, Cap1 is used (zero
    ''' gives 0). Otherwise worker types SA and SB pay the configured union fee, and other types
    ''' keep their previous Total.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp("58").Capturado Then
                If mCONCEPTOStemp("58").Cap1 <> 0.0 Then
                    mCONCEPTOStemp("58").Total = mCONCEPTOStemp("58").Cap1
                Else
                    mCONCEPTOStemp("58").Total = 0.0
                End If
            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                mCONCEPTOStemp("58").Total = gPARAMS02.CuotaSindicalMonto
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the configured enrollment fee to SA or SB workers whose last movement is A. The
    ''' movement must fall inside the period, or the worker must have pending days above 0. The null
    ''' test only protects the ToUpper call. Because And is evaluated left to right at the same
    ''' level as AndAlso, the remaining tests still run when that first test fails.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp("58A").Capturado Then
                If mCONCEPTOStemp("58A").Cap1 <> 0.0 Then
                    mCONCEPTOStemp("58A").Total = mCONCEPTOStemp("58A").Cap1
                Else
                    mCONCEPTOStemp("58A").Total = 0.0
                End If
            ElseIf mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper() = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") _
                 And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or mCONCEPTOStemp.Item("DPEND").Total > 0) Then
                mCONCEPTOStemp("58A").Total = gPARAMS02.InscripcionSindical
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, any worker type beginning with "S" is charged the fixed amount. An empty
    ''' type string yields an empty first character and no charge.
    ''' </summary>
    Public Overridable Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp("58B").Capturado Then
                If mCONCEPTOStemp("58B").Cap1 <> 0.0 Then
                    mCONCEPTOStemp("58B").Total = mCONCEPTOStemp("58B").Cap1
                Else
                    mCONCEPTOStemp("58B").Total = 0.0
                End If
            ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                mCONCEPTOStemp("58B").Total = 2.5
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes a meal discount for worker types other than SB and CE, and only when the daily
    ''' salary is above a threshold built from the UMA or minimum-wage base.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            Dim mTrabtemp = mTRABAJADOR

            Dim dblFaltas As Double = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            Dim proVSM, ValorDescoMedico, ValorDsctoMedico As Double
            proVSM = CDbl(IIf(mCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim ValorVSM As Double = 0
            ' With a base of 100 the threshold is 100 × 2 × 1.2 = 240.
            ValorVSM = proVSM * 2 * 1.2

            If mCONCEPTOStemp("59").Capturado Then
                If mCONCEPTOStemp("59").Cap1 <> 0.0 Then
                    mCONCEPTOStemp("59").Total = mCONCEPTOStemp("59").Cap1
                Else
                    mCONCEPTOStemp("59").Total = 0.0
                End If
            ElseIf Not mTRABAJADOR.TipoTrabajador.Trim = "SB" And Not mTRABAJADOR.TipoTrabajador.Trim = "CE" Then
                ' A worker at or below the threshold, or any worker when DescuentoComedor is off,
                ' keeps their previous Total.
                If mTRABAJADOR.SueldoDiario > ValorVSM Then
                    If gPARAMS02.DescuentoComedor Then
                        ValorDescoMedico = 0.2

                        ValorDsctoMedico = mCONCEPTOStemp.Item("DVIG").Total + mCONCEPTOStemp.Item("DPEND").Total 'CON FAALTAS
                        Dim dblPrestamo As Double = proVSM
                        ' Base × 0.2 × (DVIG + DPEND). For example, 100 × 0.2 × 15 = 300.
                        mCONCEPTOStemp("59").Total = (dblPrestamo * ValorDescoMedico) * ValorDsctoMedico


                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function 'ALIMETOS(39)

#Region "Emision SAT"
    ''' <summary>
    ''' Overridable. When captured, the first non-zero capture is used, and with all three zero
    ''' Total is not assigned. When not captured, SA and SB workers pay the configured union
    ''' life-insurance amount and every other type is set to 0.
    ''' </summary>
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp("60").Capturado Then
                If mCONCEPTOStemp("60").Cap1 <> 0.0 Then
                    mCONCEPTOStemp("60").Total = mCONCEPTOStemp("60").Cap1
                ElseIf mCONCEPTOStemp("60").Cap2 <> 0.0 Then
                    mCONCEPTOStemp("60").Total = mCONCEPTOStemp("60").Cap2
                ElseIf mCONCEPTOStemp("60").Cap3 <> 0.0 Then
                    mCONCEPTOStemp("60").Total = mCONCEPTOStemp("60").Cap3
                End If
            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                mCONCEPTOStemp("60").Total = gPARAMS02.SeguroVidaSindicato
            Else
                mCONCEPTOStemp("60").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero capture among Cap1 to Cap3, regardless of Capturado. With all zero,
    ''' Total is unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp("60A").Cap1 <> 0.0 Then
                mCONCEPTOStemp("60A").Total = mCONCEPTOStemp("60A").Cap1
            ElseIf mCONCEPTOStemp("60A").Cap2 <> 0.0 Then
                mCONCEPTOStemp("60A").Total = mCONCEPTOStemp("60A").Cap2
            ElseIf mCONCEPTOStemp("60A").Cap3 <> 0.0 Then
                mCONCEPTOStemp("60A").Total = mCONCEPTOStemp("60A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function 'SEG_VIDA_CONFI

    ''' <summary>
    ''' Same first-non-zero-capture rule as the previous concept. A Total left from an earlier run
    ''' remains when all captures are zero.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp("60B").Cap1 <> 0.0 Then
                mCONCEPTOStemp("60B").Total = mCONCEPTOStemp("60B").Cap1
            ElseIf mCONCEPTOStemp("60B").Cap2 <> 0.0 Then
                mCONCEPTOStemp("60B").Total = mCONCEPTOStemp("60B").Cap2
            ElseIf mCONCEPTOStemp("60B").Cap3 <> 0.0 Then
                mCONCEPTOStemp("60B").Total = mCONCEPTOStemp("60B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function 'DEDUCCION_COMP_PT

    ''' <summary>
    ''' First non-zero capture wins. No formula applies when all three captures are zero.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp("61").Cap1 <> 0.0 Then
                mCONCEPTOStemp("61").Total = mCONCEPTOStemp("61").Cap1
            ElseIf mCONCEPTOStemp("61").Cap2 <> 0.0 Then
                mCONCEPTOStemp("61").Total = mCONCEPTOStemp("61").Cap2
            ElseIf mCONCEPTOStemp("61").Cap3 <> 0.0 Then
                mCONCEPTOStemp("61").Total = mCONCEPTOStemp("61").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function 'PAGO_X_CHEQUE

#End Region

    ''' <summary>
    ''' Uses Cap1 when non-zero and 0 otherwise. Capturado and the balance collection are not
    ''' consulted.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS("62").Cap1 <> 0.0 Then
                mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1
            Else
                mCONCEPTOS("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function 'DESCUENTO_FONDO_AHORRO


    ''' <summary>
    ''' When not captured, the charge and remaining balance are built from the worker's balance
    ''' entries for concept 63.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("63").Capturado Then
                If mCONCEPTOS("63").Cap1 <> 0.0 Then
                    mCONCEPTOS("63").Total = mCONCEPTOS("63").Cap1
                Else
                    mCONCEPTOS("63").Total = 0
                End If
            Else
                ' Both values are reset first so the loop's sums start at zero on every run.
                ' Without this, recalculating the same worker would add onto the earlier result.
                mCONCEPTOS("63").Total = 0
                mCONCEPTOS("63").Saldo = 0
                If mSALDOS IsNot Nothing Then
                    For Each saldo As CLS_SALDOS In mSALDOS
                        If saldo.ClaveConcepto = "63" Then
                            ' For a balance of 500 with an installment of 200, the remainder is
                            ' 300, so 200 is charged. For a balance of 150 with an installment of
                            ' 200, the remainder is negative, so the 150 balance is charged and
                            ' nothing is left. When the two are equal, the remainder is 0, which
                            ' is not above 0, so the full balance is charged.
                            Dim LiquidarElSaldo = saldo.Saldo - saldo.Descuento
                            mCONCEPTOS("63").Total += IIf(LiquidarElSaldo > 0, saldo.Descuento, saldo.Saldo)
                            ' Saldo adds each match's remainder, so with several entries it holds
                            ' the sum of all remainders.
                            mCONCEPTOS("63").Saldo += IIf(LiquidarElSaldo > 0, LiquidarElSaldo, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function 'PRESTAMO_FAHORRO

    ''' <summary>
    ''' Only a captured concept is set, to Cap1 or 0. A concept that is not captured keeps its
    ''' previous Total.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("64").Capturado Then
                If mCONCEPTOS("64").Cap1 <> 0.0 Then
                    mCONCEPTOS("64").Total = mCONCEPTOS("64").Cap1
                Else
                    mCONCEPTOS("64").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try

    End Function 'CAHORRO

    ''' <summary>
    ''' Same rule as concept 64: captured gives Cap1 or 0, and otherwise the existing Total is left
    ''' in place.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mCONCEPTOStemp = mCONCEPTOS
            If mCONCEPTOStemp("64A").Capturado Then
                If mCONCEPTOStemp("64A").Cap1 <> 0.0 Then
                    mCONCEPTOStemp("64A").Total = mCONCEPTOStemp("64A").Cap1
                Else
                    mCONCEPTOStemp("64A").Total = 0.0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try

    End Function 'CAHORRO

#End Region

End Class
