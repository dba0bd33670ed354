' Computes a worker's payroll concept totals for one period. These cover integration-table
' provisions, a fixed aid amount, perception and deduction sums, net pay split by payment type,
' exempt and taxable amounts, a payroll-tax base and a foreign-currency split. Every routine reads
' and writes the Total (and sometimes Cap) fields of entries in the shared concept collection,
' keyed by concept code, so one routine's output is another's input. PERC and DEDU must be summed
' before the net-pay routines, EXEN before its deductible split, and DAUS filled before SAR. Each
' routine catches its own exception, shows it in a message box and stops, keeping any totals
' already written.
Option Explicit On
Imports System.Data
Imports Microsoft.VisualBasic.FirstDayOfWeek
Imports Microsoft.VisualBasic.FirstWeekOfYear
Imports System.Math
#Const Sybase = 0
#Const SQLServer = 1

Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

#Region "CLS_FAMA"
    ''' <summary>
    ''' Matches the integration table row on the trimmed worker type and the seniority year. The
    ''' provision is dias_aguinaldo / 365 × (DNOM + SEPD + DPEND + adjustment day) × daily salary.
    ''' Inside the innermost With, dotted members such as .Categoria and .FechaInicial belong to the
    ''' period, while worker members are spelled out in full.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim intPeriodosPago As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        ' Days in the month of the period's start date: 31 for January, 29 for
                        ' February 2020. The adjustment day below needs this to be 31.
                        Dim intDias As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim intAjuste As Integer = 0
                        '25 DICIEMBRE DE 2015 Y febrero 29 del 2020

                        If (((intDias = 31) And (Mid(.Categoria, 1, 1) = "Q") And (.IsMesFin) _
                            And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza))) Then
                            ' One extra day is added only when the month has 31 days, the period
                            ' category starts with Q, the period closes the month, the worker type
                            ' starts with C and PagoConfianza is set. Because And does not
                            ' short-circuit, every operand is evaluated even when an earlier one
                            ' is False.
                            intAjuste = 1
                        End If
                        '**********************
                        Dim intAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + _
                            1
                        ' Full years served are counted from the hire date. A hire on the last
                        ' day of one year and a period ending the next day gives 0, so the
                        ' seniority looked up here is 1. The row must match
                        ' both the trimmed worker type and this seniority.
                        Dim drTiposIntegracion As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' AND antiguedad = '" & intAntiguedad & "'")
                        Dim dblTotalProvision As Double
                        If drTiposIntegracion.Length > 0 Then
                            ' Example: 15 days from the table, DNOM 15, SEPD 0, DPEND 0,
                            ' adjustment 1 and daily salary 100 give 15 / 365 × 16 × 100 ≈ 65.75.
                            dblTotalProvision = ((CInt(drTiposIntegracion(0)("dias_aguinaldo")) / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + intAjuste) * mTRABAJADOR.SueldoDiario)
                        End If

                        ' Runs even when no table row matched. In that case dblTotalProvision
                        ' still holds its default of 0, so AGUI is overwritten with zero rather
                        ' than kept.
                        mCONCEPTOS.Item("AGUI").Total = dblTotalProvision
                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is only reported; the caller gets no error signal and the function
            ' returns no value.
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as c_AGUI_PROVISION_AGUINALDO_ but reads the dias_vacaciones column and writes
    ''' PVAC. The lookup key, adjustment-day rule and day sum are duplicated, so a change to one
    ''' routine needs the same change in the other.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim intPeriodosPago As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim intDias As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim intAjuste As Integer = 0
                        If (((intDias = 31) And (Mid(.Categoria, 1, 1) = "Q") And (.IsMesFin) _
                             And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza))) Then
                            intAjuste = 1
                        End If
                        Dim intAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + _
                            1
                        Dim drTiposIntegracion As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' AND antiguedad = '" & intAntiguedad & "'")
                        Dim dblTotalProvision As Double
                        If drTiposIntegracion.Length > 0 Then
                            ' Example: 12 days, DNOM 15, SEPD 1, DPEND 0, adjustment 0 and daily
                            ' salary 200 give 12 / 365 × 16 × 200 ≈ 105.21.
                            dblTotalProvision = ((CInt(drTiposIntegracion(0)("dias_vacaciones")) / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + intAjuste) * mTRABAJADOR.SueldoDiario)
                        End If
                        ' Set to zero when no integration row exists for this worker type and
                        ' seniority.
                        mCONCEPTOS.Item("PVAC").Total = dblTotalProvision
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same table lookup as the vacation provision but adds no adjustment day. The result
    ''' is then scaled by the row's porcentaje_prima, read as a percentage.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim intPeriodosPago As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                Dim intAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + _
                    1
                Dim drTiposIntegracion As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' AND antiguedad = '" & intAntiguedad & "'")
                Dim dblTotalProvision As Double
                If drTiposIntegracion.Length > 0 Then
                    Dim intDiasVacaciones As Integer = drTiposIntegracion(0)("dias_vacaciones")
                    Dim dblPorcentajePrima As Double = drTiposIntegracion(0)("porcentaje_prima")
                    ' Example: 12 days, DNOM 15, daily salary 100 and porcentaje_prima 25 give 12
                    ' / 365 × 15 × 100 × 0.25 ≈ 12.33.
                    dblTotalProvision = ((intDiasVacaciones / 365) * (.Item("DNOM").Total + .Item("SEPD").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (dblPorcentajePrima / 100)
                End If
                .Item("PROPV").Total = dblTotalProvision
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid days are the period's Dias, plus one for a category starting with S, plus one under the
    ''' same month-end rule as the provisions, minus the absence days in DAUS. The result is
    ''' SueldoIntegrado × paid days × 0.02.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim intPeriodosPago As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)
                        Dim intAjuste As Integer = 0
                        Dim intDias As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim intDiasQuincena As Integer = 0
                        If (((intDias = 31) And (Mid(.Categoria, 1, 1) = "Q") And (.IsMesFin) _
                             And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza))) Then

                            intDiasQuincena = 1
                        End If

                        ' DAUS must already hold the absence days, for example copied in by
                        ' c_NO_CALCULADO_INCAPACITADO. Assigning the Double Total to an Integer
                        ' rounds it to a whole number.
                        Dim intDiasAusentismo As Integer = mCONCEPTOS.Item("DAUS").Total
                        ' Example: Dias 15, category Q with the month-end day 1, DAUS 2 and
                        ' SueldoIntegrado 200 give 200 × 14 × 0.02 = 56. Nothing clamps the day
                        ' count, so absences larger than the paid days give a negative total.
                        Dim dblTotalProvision As Double = mTRABAJADOR.SueldoIntegrado * ((.Dias + intPeriodosPago + intDiasQuincena) - intDiasAusentismo) * 0.02
                        mCONCEPTOS.Item("SAR").Total = dblTotalProvision
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only when all of these hold: the worker is active, the trimmed type
    ''' is SAB, the company is 003 and the branch is 043. In every other case AYDE is not touched,
    ''' so any earlier value stays.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If (.Activo = True) Then
                        If (.TipoTrabajador.Trim() = "SAB") Then
                            If (.ClaveCompania.Trim() = "003" And .ClaveSucursal.Trim() = "043") Then
                                mCONCEPTOS.Item("AYDE").Total = 210
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Both accumulators are zeroed before the loop, so calling this again does not double them.
    ''' PERC sums perception concepts flagged Totaliza. NOGR sums perception concepts of class
    ''' AJUSTE whatever their Totaliza flag, so one concept can feed both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += Concepto.Total
                End If
                If Concepto.TipoConcepto.Trim = "P" And Concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += Concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Zeroes DEDU, then adds the Total of every deduction-type concept flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += Concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must be current before this runs. All three payment
    ''' concepts are zeroed first. The net then goes into exactly one of them, chosen by the
    ''' trimmed, upper-cased payment type. Any other payment type leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '*******************************************
                Dim dblPAGO As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Then
                    .Item("TARJ").Total = dblPAGO
                Else
                    If (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                        .Item("CHEQ").Total = dblPAGO
                    Else
                        If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                            .Item("TOTA").Total = dblPAGO
                        End If
                    End If
                End If
                '*******************************************
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_ but also handles an overdraft when DEDU is non-zero.
    ''' CreaSobreGiro receives the signed net, and SGIRO receives the shortfall as a positive
    ''' amount. Example: PERC 1000 and DEDU 1200 give a net of -200, so SGIRO becomes 200 and -200
    ''' still goes into the payment concept.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        '*******************************************
                        Dim dblPAGO As Double = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            ' SecuenciaActual and Clave are read from the period because mPERIODO
                            ' is the innermost With, while the worker key is named explicitly.
                            CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, dblPAGO, .Clave.Trim)
                            If dblPAGO < 0 Then
                                Dim dblSobreGiro As Double = dblPAGO * -1
                                mCONCEPTOS.Item("SGIRO").Total = dblSobreGiro
                            Else
                                ' Only reached when DEDU is non-zero. When DEDU is zero, SGIRO
                                ' keeps whatever value it already had.
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If
                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0
                        If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Then
                            mCONCEPTOS.Item("TARJ").Total = dblPAGO
                        Else
                            If (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                                mCONCEPTOS.Item("CHEQ").Total = dblPAGO
                            Else
                                If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                                    mCONCEPTOS.Item("TOTA").Total = dblPAGO
                                End If
                            End If
                        End If
                        '*******************************************
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to card and cheque payment types; for any other type CHEQ1 is left unchanged.
    ''' CHEQ1 = PERC − (51 + 59 + 65 + REDO). Example: PERC 5000 with 51, 59, 65 and REDO totalling
    ''' 1200 gives 3800.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = _
                        .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash payment only, TOTA is set to PERC minus DEDU. Other payment types leave TOTA
    ''' untouched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If (UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO") Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' And binds tighter than Or, so the test is (perception type And non-zero total) Or key 49.
    ''' Concept 49 therefore adds its Exento whatever its type or total. The sum replaces EXEN
    ''' rather than adding to it.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Try
            Dim dblExentos As Double = 0
            For Each Concepto In mCONCEPTOS
                If (Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 Or Concepto.Clave.Trim = "49") Then
                    dblExentos += Concepto.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = dblExentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by the factor read as a percentage. Example: EXEN 1000 and factor 30 give EXDED
    ''' 300 and EXNDE 700. With a zero factor neither concept is written, so earlier values remain.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim dblSubcidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim dblMonto As Double = .Item("EXEN").Total * dblSubcidio

                    Dim dblNDES As Double = .Item("EXEN").Total - dblMonto

                    .Item("EXDED").Total = dblMonto
                    .Item("EXNDE").Total = dblNDES

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PGR1 is read only after GENERA_PERCEPCION_GRAVADA_ returns, so it holds whatever that call
    ''' left there. RPGR1 is then subtracted from it in place, which means a second run subtracts
    ''' RPGR1 again.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            With mCONCEPTOS
                .Item("PGR1").Total = .Item("PGR1").Total - .Item("RPGR1").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The three totals are zeroed, then rebuilt in one pass over the concepts. Spaces are stripped
    ''' from the configured list, and a comma is placed before the list and after the key. Example:
    ''' list "01, 02," becomes ",01,02,", and concept 01 is found as ",01,".
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Dim strClave As String
        Try
            With mCONCEPTOS
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0
                For Each Concepto In mCONCEPTOS
                    strClave = Concepto.Clave.Trim + ","
                    ' InStr's position is combined bitwise with the Boolean tests, where True is
                    ' -1, so any found position keeps the result non-zero. A concept must also be
                    ' a non-zero perception flagged Totaliza.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & strClave) And Concepto.TipoConcepto.Trim = "P" And Not Concepto.Total = 0 And Concepto.Totaliza Then
                        ' The configured rate is used as a direct multiplier, not divided by 100.
                        ' Example: total 1000 and rate 0.02 add 20 to 2%SN and 1000 to B2%N.
                        .Item("2%SN").Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += Concepto.Total
                    End If
                    ' This test matches the whole key between commas, with no type, zero or
                    ' Totaliza filter. BIETU therefore adds any listed concept, deductions included.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & Concepto.Clave.Trim & ",") Then
                        .Item("BIETU").Total += Concepto.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS. It also zeroes CHEQ
    ''' for card or cheque payment, and TOTA for every other payment type, including unrecognised
    ''' ones.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when some 01A capture field is non-zero. 01A comes from Cap1 times the exchange
    ''' rate, or else from Cap3, and half of it is kept. If only Cap2 is set, 01A is left unchanged
    ''' and the half stays 0. Concepts 61 and 50 each take their first non-zero capture field;
    ''' otherwise they are derived from that half.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    '*****************************************************************
                    '09 de julio de 2015
                    Dim intDias As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim dblMontoChequeCalrerex As Double = .Item("50").Total
                    '*****************************************************************
                    '** 26 de octubre de 2011
                    'Cambio 14 octubre 2014
                    Dim dblTotal As Double
                    If ((.Item("01A").Cap1 <> 0) Or (.Item("01A").Cap2 <> 0) Or (.Item("01A").Cap3 <> 0)) Then
                        If (.Item("01A").Cap1 <> 0) Then
                            ' Example: Cap1 100 and exchange rate 20 give an 01A of 2000 and a
                            ' half of 1000.
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            dblTotal = .Item("01A").Total / 2
                        Else
                            If (.Item("01A").Cap3 <> 0) Then
                                .Item("01A").Total = .Item("01A").Cap3
                                dblTotal = .Item("01A").Total / 2
                            End If
                        End If
                        If (.Item("61").Cap1 <> 0) Then
                            .Item("61").Total = .Item("61").Cap1
                        Else
                            If (.Item("61").Cap2 <> 0) Then
                                .Item("61").Total = .Item("61").Cap2
                            Else
                                If (.Item("61").Cap3 <> 0) Then
                                    .Item("61").Total = .Item("61").Cap3
                                Else
                                    ' Continuing the example, 65A of 150 gives 61 = 850. The value
                                    ' is written back to Cap1 and marked captured, so a later call
                                    ' on the same concepts takes the Cap1 branch and keeps 850
                                    ' instead of recomputing it.
                                    .Item("61").Total = dblTotal - .Item("65A").Total
                                    .Item("61").Cap1 = .Item("61").Total
                                    .Item("61").Capturado = True
                                    '30 OCTUBRE DE 2015
                                    .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                                End If
                            End If
                        End If
                        If (.Item("50").Cap1 <> 0) Then
                            ' When Cap1 is already set, CHEQ is subtracted from Cap1 itself and
                            ' the result is stored back. Running this again therefore subtracts
                            ' CHEQ a second time.
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            '30 OCTUBRE DE 2015
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        Else
                            If (.Item("50").Cap2 <> 0) Then
                                .Item("50").Total = .Item("50").Cap2
                            Else
                                If (.Item("50").Cap3 <> 0) Then
                                    .Item("50").Total = .Item("50").Cap3
                                Else
                                    ' Continuing the example, 61 of 850 minus CHEQ of 300 gives 50
                                    ' = 550, which is stored in Cap1 and recorded as an incidence
                                    ' for the worker.
                                    .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                                    .Item("50").Total = .Item("50").Cap1
                                    .Item("50").Capturado = True
                                    '30 OCTUBRE DE 2015
                                    .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function
#End Region
End Class
