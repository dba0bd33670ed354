' Computes payroll provisions and summary totals for one worker and one period, each method
' reading and writing the Total of keyed entries in the shared concepts collection. Provision
' methods multiply a daily or integrated salary by a day count; some also use seniority-based days
' and percentages from the integration-types table. Summary methods add concept totals by type
' ("P" or "D") into accumulators such as PERC, NOGR, DEDU, EXEN and the 2%SN and IETU bases, then
' place the net in TARJ, CHEQ or TOTA by payment type. Later methods read totals that earlier ones
' write, so PERC and DEDU must be computed before the net and payout methods, and EXEN before its
' deductible split. Every method catches exceptions and shows them in a message box, so a failure
' leaves only the totals written before it.
#Region "Imports"

Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


#End Region


Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

#Region "SUA"


#Region "Provisiones"

    ''' <summary>
    ''' Sets PINFP to integrated salary times an adjusted day count times 0.05. It adds one day for
    ''' an "S" category, adds the extra-day adjustment below, and subtracts the DAUS total. Example:
    ''' SueldoIntegrado 300, Dias 15, "Q" category with the extra day, DAUS 2 gives 300 × (15 + 0 +
    ''' 1 − 2) × 0.05 = 210.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim ValorDiasAgr As Integer
                        Dim AjustePeriodicidad As Integer
                        ' Only the first character of the category is tested. An empty category
                        ' yields an empty string, so the adjustment is 0.
                        Dim AjustePeriodo As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        '20100128
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        AjustePeriodicidad = 0
                        ' The extra day needs all five conditions together: a 31-day month (taken
                        ' from FechaInicial), a "Q" category, IsMesFin, a worker type starting
                        ' with "C", and the PagoConfianza parameter. The operator is And, not
                        ' AndAlso, so every operand is evaluated.
                        If DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            AjustePeriodicidad = 1
                        End If
                        ' Assigning the Double total to an Integer rounds it to the nearest whole
                        ' number, with halves going to even. So 2.5 DAUS subtracts 2 days and 1.5
                        ' subtracts 2.
                        ValorDiasAgr = mCONCEPTOS.Item("DAUS").Total
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + AjustePeriodo + AjustePeriodicidad - ValorDiasAgr) * 0.05
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    '###################################
    '######## PROVISION AGUINALDO ######
    '###################################
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mAno As Integer
                Dim mValor As Double
                Dim row() As DataRow
                ' DateDiff by year counts calendar-year boundaries crossed, so one is taken off
                ' when the anniversary in the final year is not reached yet, and +1 makes the
                ' first year 1. Hired in December with a period ending the next January gives 1.
                mAno = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
                ' Example: hired 2015-06-01, period ending 2020-03-15. DateDiff gives 5, so mAno
                ' starts at 6. The hire date plus 5 years is 2020-06-01, which is after the period
                ' end, so mAno drops to 5.
                If DateAdd(DateInterval.Year, mAno - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mAno -= 1
                ' The seniority value is compared as a quoted string against antiguedad, together
                ' with the trimmed worker type. When no row matches, mValor keeps its default of
                ' 0.
                row = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAno & "'")
                If row.Length > 0 Then
                    ' The division is floating point, so no days are lost to truncation. Example:
                    ' 15 aguinaldo days, DNOM 14 plus DPEND 1, SueldoDiario 200 gives 15 / 365 ×
                    ' 15 × 200 ≈ 123.29.
                    mValor = CInt(row(0)("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If
                ' PROAG is written even when the lookup found nothing, so a missing table row
                ' resets it to 0.
                .Item("PROAG").Total = mValor
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '###################################
    '######## PROVISION AGUINALDO ######
    '###################################
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mAno As Integer
                Dim mValor As Double
                Dim row() As DataRow
                With mTRABAJADOR
                    With mPERIODO
                        Dim AjustePeriodo As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim AjustePeriodicidad As Integer = 0
                        If DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            AjustePeriodicidad = 1
                        End If
                        mAno = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
                        If DateAdd(DateInterval.Year, mAno - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mAno -= 1
                        row = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAno & "'")
                        If row.Length > 0 Then
                            ' Example: 15 aguinaldo days, DNOM 14, SEPD 0, DPEND 1, adjustment 1,
                            ' SueldoDiario 200 gives 15 / 365 × 16 × 200 ≈ 131.51.
                            mValor = CInt(row(0)("dias_aguinaldo")) / 365 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + AjustePeriodicidad) * mTRABAJADOR.SueldoDiario
                        End If
                        ' As with PROAG, a missing table row writes 0 here.
                        mCONCEPTOS.Item("AGUI").Total = mValor
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    '###################################
    '######## PROVISION VACACIONES #####
    '###################################
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mAno As Integer
                Dim mValor As Double
                Dim row() As DataRow
                With mTRABAJADOR
                    With mPERIODO
                        Dim AjustePeriodo As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim AjustePeriodicidad As Integer = 0
                        If DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            AjustePeriodicidad = 1
                        End If
                        mAno = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
                        If DateAdd(DateInterval.Year, mAno - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mAno -= 1
                        row = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAno & "'")
                        If row.Length > 0 Then
                            ' Example: 12 vacation days, 16 days in the base, SueldoDiario 200
                            ' gives 12 / 365 × 16 × 200 ≈ 105.21.
                            mValor = CInt(row(0)("dias_vacaciones")) / 365 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + AjustePeriodicidad) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("PVAC").Total = mValor
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function


    '#############################################################
    '######## PROVISION PRIMA DE VACACIONES O DOMINICAL ##########
    '#############################################################
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim AjustePeriodo As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                Dim mAno As Integer
                Dim mValor As Double
                Dim row() As DataRow
                mAno = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
                If DateAdd(DateInterval.Year, mAno - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mAno -= 1
                row = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAno & "'")
                If row.Length > 0 Then
                    Dim mDiasVac As Integer, mPorcentajeVac As Double
                    mDiasVac = CInt(row(0)("dias_vacaciones"))
                    mPorcentajeVac = CDbl(row(0)("porcentaje_prima"))
                    ' Example: 12 vacation days, 25 percent premium, DNOM + SEPD + DPEND = 15,
                    ' SueldoDiario 200 gives 12 / 365 × 15 × 200 × 0.25 ≈ 24.66.
                    mValor = mDiasVac / 365 * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcentajeVac / 100)
                End If
                .Item("PROPV").Total = mValor
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same day count as PINFP (the "S" day, the 31-day "Q" day, minus DAUS) but a 0.02
    ''' factor. Example: 300 × 14 × 0.02 = 84.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ValorDiasAgr As Integer
                With mTRABAJADOR
                    With mPERIODO
                        Dim AjustePeriodo As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)

                        '20100128
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim AjustePeriodicidad As Integer = 0
                        If DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            AjustePeriodicidad = 1
                        End If

                        ' As in PINFP, the DAUS total is rounded to a whole number of days before
                        ' it is subtracted.
                        ValorDiasAgr = mCONCEPTOS.Item("DAUS").Total
                        mCONCEPTOS.Item("SAR").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + AjustePeriodo + AjustePeriodicidad - ValorDiasAgr) * 0.02
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active "SAB" worker in company "003" and branch "043".
    ''' For anyone else AYDE is not reset, so it keeps whatever value it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .Activo AndAlso .TipoTrabajador.Trim = "SAB" AndAlso (.ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043") Then
                        mCONCEPTOS.Item("AYDE").Total = 210.0#
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Percepciones y Deducciones"

    ''' <summary>
    ''' Rebuilds PERC and NOGR from zero on each call, so repeated runs do not double-count. PERC
    ''' adds every "P" concept marked Totaliza. NOGR adds every "P" concept of class "AJUSTE"
    ''' whatever its Totaliza flag, so one concept can count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("PERC").Total = 0.0#
            mCONCEPTOS.Item("NOGR").Total = 0.0#
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    With mCONCEPTOS.Item("PERC")
                        .Total += mCONCEPTO.Total
                    End With
                End If
                '### Se agrego este if porque los conceptos tipo "NoGravados" no estan totalizando
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    With mCONCEPTOS.Item("NOGR")
                        .Total += mCONCEPTO.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of the totals of all "D" concepts marked Totaliza. The
    ''' net and payout methods read this value, so it must run before them.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("DEDU").Total = 0.0#
            For Each mCONCEPTO In mCONCEPTOS
                If (mCONCEPTO.TipoConcepto.Trim = "D") And (mCONCEPTO.Totaliza) Then
                    With mCONCEPTOS.Item("DEDU")
                        .Total += mCONCEPTO.Total
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC − DEDU. All three payout concepts are cleared first, and the net goes to the
    ''' one matching the payment type, compared without regard to case. An unrecognised type leaves
    ''' all three at 0. Example: PERC 5000, DEDU 1200 and "tarjeta" gives TARJ 3800.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mNeto As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0.0#
                .Item("TOTA").Total = 0.0#
                .Item("TARJ").Total = 0.0#
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mNeto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mNeto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mNeto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does the same payout split as the method above. In addition, whenever DEDU is nonzero it
    ''' calls CreaSobreGiro and sets SGIRO. When DEDU is zero, SGIRO is left as it was.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim mNeto As Double
                        mNeto = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' Inside the innermost With block, .Clave refers to mPERIODO, while
                            ' the first argument is taken explicitly from mTRABAJADOR.
                            CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mNeto, .Clave.Trim)

                            ' SGIRO holds the shortfall as a positive amount. Example: PERC 1000,
                            ' DEDU 1300 gives a net of −300 and SGIRO 300. The negative net is
                            ' still placed in the payout concept below.
                            If mNeto < 0 Then
                                Dim sobregiro As Double
                                sobregiro = mNeto * -1
                                mCONCEPTOS.Item("SGIRO").Total = sobregiro
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0.0
                            End If

                        End If


                        mCONCEPTOS.Item("CHEQ").Total = 0.0#
                        mCONCEPTOS.Item("TOTA").Total = 0.0#
                        mCONCEPTOS.Item("TARJ").Total = 0.0#
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = mNeto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = mNeto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = mNeto
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque pay only, CHEQ1 is PERC minus the totals of concepts 51, 59, 65 and REDO,
    ''' not the full DEDU. For other payment types CHEQ1 is not touched.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes PERC − DEDU to TOTA only for cash pay. Other payment types leave TOTA unchanged
    ''' rather than zeroed.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Exento field, not Total, into EXEN.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mExentos As Double
        Try
            mExentos = 0.0#
            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads as ("P" type with a nonzero total) or
                ' key "49". Concept 49 is therefore counted whatever its type or total.
                If (mCONCEPTO.TipoConcepto.Trim = "P" And Not mCONCEPTO.Total = 0 Or mCONCEPTO.Clave.Trim = "49") Then
                    mExentos += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = mExentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the FactorSubcidio percentage into a deductible part (EXDED) and the
    ''' remainder (EXNDE). Example: EXEN 1000 and a factor of 30 give 300 and 700. When the factor
    ''' is 0, both are left unchanged.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If Not gPARAMS02.FactorSubcidio = 0 Then
                    Dim mPorcSubcidio As Double = gPARAMS02.FactorSubcidio / 100.0#
                    Dim mExentoDedu As Double = .Item("EXEN").Total * mPorcSubcidio
                    Dim mExentoNDedu As Double = .Item("EXEN").Total - mExentoDedu
                    .Item("EXDED").Total = mExentoDedu
                    .Item("EXNDE").Total = mExentoNDedu
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the taxable-income calculation entirely to the module function. This wrapper only
    ''' adds the error message with its own name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds three accumulators from zero in one pass. 2%SN and its base B2%N come from
    ''' qualifying perceptions. BIETU comes from the concepts listed in the IETU parameter.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS.Item("2%SN").Total = 0.0#
            mCONCEPTOS.Item("B2%N").Total = 0.0#
            mCONCEPTOS.Item("BIETU").Total = 0.0#
            For Each mCONCEPTO In mCONCEPTOS
                ' The key is searched with a trailing comma appended. A concept qualifies only
                ' when that text occurs in Conceptos2pSn.
                Dim lstrConcepto As String = mCONCEPTO.Clave.Trim & ","
                ' InStr returns 0 when the key is absent, which makes the whole And chain false.
                ' Otherwise the concept must also be a "P" type, have a nonzero total and be
                ' marked Totaliza.
                If (
                    InStr(gPARAMS02.Conceptos2pSn, lstrConcepto) And
                    (mCONCEPTO.TipoConcepto.Trim = "P") And
                    Not mCONCEPTO.Total = 0 And
                    (mCONCEPTO.Totaliza)
                ) Then
                    With mCONCEPTOS.Item("2%SN")
                        ' Example: with a rate of 0.02, a qualifying concept of 1000 adds 20 to
                        ' 2%SN and 1000 to B2%N.
                        .Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    End With
                    With mCONCEPTOS.Item("B2%N")
                        .Total += (mCONCEPTO.Total)
                    End With
                End If
                ' This test matches whole comma-separated keys, and it applies to
                ' concepts of any type, total or Totaliza setting.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") > 0 Then
                    With mCONCEPTOS.Item("BIETU")
                        .Total += (mCONCEPTO.Total)
                    End With
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region


#End Region

End Class
