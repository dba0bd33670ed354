' Computes a worker's payroll provisions and totals by reading and writing the Total of concepts
' in a collection keyed by concept code. The aguinaldo, vacation and vacation-premium provisions
' look up the worker type and seniority in dbTIPOSINTEGRACION and prorate the yearly days by the
' paid days times the daily salary. SAR takes 2% of the integrated salary over the period days
' less absences. The totaling methods fill PERC, DEDU, EXEN and related concepts, and the payment
' methods split PERC minus DEDU into card, check or cash, so PERC and DEDU must already be
' computed in the same run. Each method catches its own exceptions and shows a message box,
' keeping whatever totals it had already written.
Imports System
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.BaseDeDatos
Imports Lorvavex.TiposGlobales


Partial Public Class CLS_DRATAVO_518
    Implements I_FORMULARIO

#Region "Nomina Normal"

    ''' <summary>
    ''' Prorates the yearly aguinaldo days by the paid days (DNOM plus DPEND, plus one extra day in
    ''' some cases) times SueldoDiario. For example, 15 days, DNOM 15, DPEND 0, an extra day and
    ''' SueldoDiario 300 give 15/365 × 16 × 300 = 197.26.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lincentea As Double
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDMESM As Integer
            Dim lANTIGUEDAD As Integer
            Dim dr_tipos() As DataRow
            Dim lincentealmes As Integer = 0

            ' Days in the month of the period's start date, for example 31 for a period that
            ' starts in March.
            lDMESM = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            ' The extra day applies only when all five conditions hold. VB's And evaluates every
            ' operand, so each property is read even when an earlier test already failed.
            If lDMESM = 31 _
            And Mid(lPERIODO.Categoria, 1, 1) = "Q" _
            And lPERIODO.IsMesFin _
            And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
            And gPARAMS02.PagoConfianza Then
                lincentealmes = 1
            End If

            ' Seniority counts full anniversaries reached by the end of the period. A hire
            ' on 31 Dec with a period ending 1 Jan gives 0 + 1 = 1.
            lANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' DataTable.Select filter: the row must match both the worker type and the seniority,
            ' which is compared as quoted text. When several rows match, only the first is used.
            dr_tipos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND " +
                                                 "antiguedad = '" + CStr(lANTIGUEDAD) + "'")

            If dr_tipos.Length > 0 Then
                ' The / operator divides as Double, so 15/365 is not truncated to zero.
                lincentea = (CInt(dr_tipos(0)("dias_aguinaldo")) / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lincentealmes) * mTRABAJADOR.SueldoDiario

            End If

            ' Runs even when no row matched, so AGUI is overwritten with 0 in that case.
            lCONCEPTOS("AGUI").Total = lincentea
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration as the aguinaldo provision but with dias_vacaciones. For example, 12 days,
    ''' DNOM 15, DPEND 0, no extra day and SueldoDiario 200 give 12/365 × 15 × 200 = 98.63.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lincentev As Double
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lDMESM As Integer
            Dim lANTIGUEDAD As Integer
            Dim dr_tipos() As DataRow
            Dim lincentealmes As Integer = 0

            lDMESM = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            If lDMESM = 31 _
             And Mid(lPERIODO.Categoria, 1, 1) = "Q" _
             And lPERIODO.IsMesFin _
             And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
            And gPARAMS02.PagoConfianza Then
                lincentealmes = 1
            End If

            ' Seniority is computed the same way as for the aguinaldo, so both provisions read the
            ' same table row.
            lANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            dr_tipos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND " +
                                                 "antiguedad = '" + CStr(lANTIGUEDAD) + "'")

            If dr_tipos.Length > 0 Then
                lincentev = (CInt(dr_tipos(0)("dias_vacaciones")) / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total + lincentealmes) * mTRABAJADOR.SueldoDiario

            End If

            ' With no matching row, lincentev keeps its default of 0 and PVAC is cleared.
            lCONCEPTOS("PVAC").Total = lincentev
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium: the vacation proration (without the extra day) times porcentaje_prima as a
    ''' percentage. For example, 12 days, 15 paid days, SueldoDiario 200 and 25% give 98.63 × 0.25 =
    ''' 24.66.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim dr_tipos() As DataRow
            Dim lPRIMAVAC As Double
            Dim lANTIGUEDAD As Integer

            lANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            dr_tipos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim + "' AND " +
                                                 "antiguedad = '" + CStr(lANTIGUEDAD) + "'")

            If dr_tipos.Length > 0 Then
                ' Implicit conversions from the row's fields. A DBNull value cannot be converted
                ' and throws, which ends in the message box.
                Dim linventa As Integer = dr_tipos(0)("dias_vacaciones")
                Dim lprima As Double = dr_tipos(0)("porcentaje_prima")

                lPRIMAVAC = ((linventa / 365) * (lCONCEPTOS("DNOM").Total + lCONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario * (lprima / 100)

            End If

            ' PROPV is set to 0 when no row matched the worker type and seniority.
            lCONCEPTOS("PROPV").Total = lPRIMAVAC
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision: 2% of SueldoIntegrado times the period days plus the extra day minus absence
    ''' days. For example, SueldoIntegrado 350, Dias 15, no extra day and DAUS 2 give 350 × 13 ×
    ''' 0.02 = 91.00.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lincentesar As Double
            Dim lDMESM As Integer
            Dim lincentealmes As Integer = 0
            Dim ldaus As Integer
            lDMESM = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))


            ' Same extra-day test as the aguinaldo and vacation provisions.
            If lDMESM = 31 _
            And Mid(lPERIODO.Categoria, 1, 1) = "Q" _
            And lPERIODO.IsMesFin _
            And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" _
            And gPARAMS02.PagoConfianza Then
                lincentealmes = 1
            End If

            ' Assigning the Double total to an Integer rounds to the nearest whole number, with
            ' halves going to the even number.
            ldaus = lCONCEPTOS("DAUS").Total
            ' If DAUS exceeds Dias plus the extra day, the result is negative.
            lincentesar = ((mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + lincentealmes - ldaus)) * 0.02)


            lCONCEPTOS("SAR").Total = lincentesar
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets a fixed 210 in AYDE only for active SAB workers in company 003, branch 043. For every
    ''' other worker, AYDE keeps its prior value because it is never reset here.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If lTRABAJADOR.Activo Then
                If lTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If lTRABAJADOR.ClaveCompania.Trim = "003" And lTRABAJADOR.ClaveSucursal.Trim = "043" Then
                        lCONCEPTOS("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Nomina Electronica"

#Region "LN 66 y 86"

    ''' <summary>
    ''' Rebuilds PERC as the sum of perception concepts marked Totaliza. NOGR is the sum of
    ''' perception concepts of class AJUSTE, whether or not they are marked Totaliza, so one concept
    ''' can count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconCepto As CLS_CONCEPTO
            ' Both sums are cleared first so that repeated runs do not accumulate.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each lconCepto In mCONCEPTOS
                If lconCepto.TipoConcepto.Trim = "P" And lconCepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += lconCepto.Total
                End If

                If lconCepto.TipoConcepto.Trim = "P" And lconCepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += lconCepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds DEDU as the sum of the Totals of deduction concepts marked Totaliza. It is cleared
    ''' first so that repeated runs do not accumulate.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lconCepto As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each lconCepto In mCONCEPTOS
                If lconCepto.TipoConcepto.Trim = "D" And lconCepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += lconCepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must be computed first. All three payment concepts are
    ''' cleared, then the net goes only to the one that matches TipoPago, compared after trimming
    ''' and uppercasing. Any other TipoPago leaves all three at zero, and a negative net is stored
    ''' unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim ltot_perc As Double
            ltot_perc = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total

            lCONCEPTOS("CHEQ").Total = 0
            lCONCEPTOS("TOTA").Total = 0
            lCONCEPTOS("TARJ").Total = 0



            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lCONCEPTOS("TARJ").Total = ltot_perc
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lCONCEPTOS("CHEQ").Total = ltot_perc
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lCONCEPTOS("TOTA").Total = ltot_perc
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like c_CHEQ_NOMINA_ELECTRONICA_, but it also records an overdraft. For example, PERC 1000
    ''' and DEDU 1200 give a net of -200, SGIRO 200, and TARJ -200 for a card worker.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim ltot_perc As Double
            ltot_perc = lCONCEPTOS("PERC").Total - lCONCEPTOS("DEDU").Total


            ' The overdraft step runs only when there are deductions. With DEDU at zero,
            ' CreaSobreGiro is not called and SGIRO keeps its prior value.
            If lCONCEPTOS("DEDU").Total <> 0 Then
                ' Receives the signed net, so it is called with positive nets too, not only with
                ' overdrafts.
                Call CLS_CONCEPTO.CreaSobreGiro(lTRABAJADOR.Clave.Trim, lPERIODO.SecuenciaActual, ltot_perc, lPERIODO.Clave.Trim)
                If ltot_perc < 0 Then
                    Dim lsobregiro As Double
                    lsobregiro = ltot_perc * -1
                    lCONCEPTOS("SGIRO").Total = lsobregiro
                Else
                    lCONCEPTOS("SGIRO").Total = 0
                End If
            End If


            ' Cleared after the overdraft step, so the payment split does not depend on the order
            ' of that step.
            lCONCEPTOS("CHEQ").Total = 0
            lCONCEPTOS("TOTA").Total = 0
            lCONCEPTOS("TARJ").Total = 0


            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                lCONCEPTOS("TARJ").Total = ltot_perc
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                lCONCEPTOS("CHEQ").Total = ltot_perc
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                lCONCEPTOS("TOTA").Total = ltot_perc
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or check workers, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO. Cash workers'
    ''' CHEQ1 keeps its prior value.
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
    ''' For cash workers only, TOTA is PERC minus DEDU. For other payment types, TOTA is left
    ''' untouched.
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
    ''' Sums the Exento amount of each perception with a nonzero Total, ignoring Totaliza. The sum
    ''' is written to EXEN and replaces any previous value.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim lconCepto As CLS_CONCEPTO
            Dim ltotalexento As Double


            ltotalexento = 0


            For Each lconCepto In mCONCEPTOS

                If lconCepto.TipoConcepto.Trim = "P" And lconCepto.Total <> 0 Then
                    ltotalexento += lconCepto.Exento
                End If

            Next

            mCONCEPTOS("EXEN").Total = ltotalexento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part (FactorSubcidio percent) and the remainder, so
    ''' c_EXEN_EXENTOS_NOMINA_ must run first. For example, EXEN 1000 and a factor of 53 give EXDED
    ''' 530 and EXNDE 470. With a factor of 0, both are left unchanged.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim lcantporimportevexento As Double
            Dim ltotalexento As Double
            Dim ltotaldeducible As Double
            Dim ltotalnodeducible As Double


            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    lcantporimportevexento = gPARAMS02.FactorSubcidio / 100
                    ltotalexento = .Item("EXEN").Total

                    ltotaldeducible = ltotalexento * lcantporimportevexento
                    ltotalnodeducible = ltotalexento - ltotaldeducible

                    .Item("EXDED").Total = ltotaldeducible
                    .Item("EXNDE").Total = ltotalnodeducible

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps GENERA_PERCEPCION_GRAVADA_ so that any exception is reported under this method's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

#Region "Deducciones"

    ''' <summary>
    ''' Accumulates the 2%-on-payroll tax and its base from the perception concepts listed in
    ''' Conceptos2pSn, and the IETU base from the concepts listed in ConceptosIETU. All three totals
    ''' are cleared first.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim lconCepto As CLS_CONCEPTO
            Dim li As String

            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each lconCepto In mCONCEPTOS
                ' Appending the comma makes the key match a whole list entry, so a key such as 5
                ' does not match 51.
                li = lconCepto.Clave.Trim & ","
                ' InStr returns a position, and any nonzero position counts as true. Each key is
                ' searched as a whole entry (spaces stripped), so every entry in Conceptos2pSn,
                ' the last one included, must end with a comma.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & li) And lconCepto.TipoConcepto.Trim = "P" And lconCepto.Total <> 0 And lconCepto.Totaliza Then
                    ' The parameter is used as a factor, not divided by 100. For example, a Total
                    ' of 1000 and a factor of 0.02 add 20 to 2%SN and 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total += lconCepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += lconCepto.Total
                End If
                ' IETU membership is checked as a whole comma-separated entry, without the type
                ' or Totaliza tests.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & lconCepto.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += lconCepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Incapacidad"

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS and zeroes the pay-out.
    ''' Card and check workers get CHEQ zeroed, and any other payment type gets TOTA zeroed; TARJ is
    ''' not touched.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Divisas Extranjeras"

    ''' <summary>
    ''' Handles a foreign-currency payment captured in 01A, whose exempt half feeds concept 61,
    ''' which in turn feeds concept 50. For example, Cap1 100 at TipoCambio 18 gives 01A 1800 and an
    ''' exempt 900; with 65A 100, concept 61 is 800; with CHEQ 300, concept 50 is 500.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim lANTIEXTRA As Double
            Dim ltotalexento As Double
            Dim lano As Double
            With mPERIODO
                lano = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With

            With mCONCEPTOS

                lano = .Item("50").Total

                ' With no capture in 01A, nothing is computed. Otherwise Cap1 is converted by the
                ' exchange rate and Cap3 is taken as is. If only Cap2 is set, 01A keeps its Total
                ' and the exempt amount stays 0.
                If .Item("01A").Cap1 = 0 And .Item("01A").Cap2 = 0 And .Item("01A").Cap3 = 0 Then
                Else
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        ltotalexento = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        ltotalexento = .Item("01A").Total / 2

                    End If

                    ' The first nonzero capture wins. When there is none, 61 is computed and saved
                    ' back as a Cap1 capture and an incidence, so later runs take the saved value.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = ltotalexento - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If


                    ' A nonzero Cap1 is replaced by Cap1 minus CHEQ and saved as an incidence.
                    ' Without a capture, 50 is 61 minus CHEQ, so 61 must be settled first, as it
                    ' is just above.
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

#End Region
#Region "IETU"

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim lconCepto As CLS_CONCEPTO
            For Each lconCepto In mCONCEPTOS
                ' Unlike the IETU test in c_DOS_POR_CIENTO_SN_, this InStr matches the key
                ' anywhere in the list, not only as a whole comma-separated entry.
                If InStr(gPARAMS02.ConceptosIETU, lconCepto.Clave.Trim) Then

                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
