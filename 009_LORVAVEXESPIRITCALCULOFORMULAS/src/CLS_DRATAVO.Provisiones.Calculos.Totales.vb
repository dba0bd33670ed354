' Computes payroll totals and writes them back into the concept collection passed in with the
' worker and the period: three provisions rated from dbTIPOSINTEGRACION by worker type and year of
' service, a 2 percent charge on SueldoIntegrado, a fixed amount, the perception, deduction,
' exempt and payroll-tax sums, the net pay split by payment type, and a chain of amounts derived
' from 01A. The methods never pass values to each other directly; they only read and write Total,
' and sometimes Cap1 or Capturado, on keyed entries of the shared collection. That makes call
' order matter: PERC and DEDU must be summed before the net-pay methods read them, EXEN before
' c_EXEN_DEDUCIBLE_, and DAUS before c_SAR_PROVISION_SAR_. Every method catches any exception and
' shows its message in a box instead of rethrowing, so the concepts written before the failure
' stay written. No method assigns a return value.
Imports LORVAVEX.ESPirit_INVERT
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Writes AGUI as the table's yearly day count prorated over 365, times the days in DNOM plus
    ''' DPEND plus the possible extra day, times SueldoDiario. For example, 15 table days, DNOM 15,
    ''' DPEND 0, no extra day and SueldoDiario 400 give 15/365 × 15 × 400 ≈ 246.58.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rowsTABLA As DataRow()
        'DATOS
        Dim AGUI As Double
        Dim antiguedad As Integer
        Dim dias_mes As Integer

        Try
            'SE INICIALIZA LA FUNCION
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            ' Days in the month of the period's start date, so a period starting in a 31-day month
            ' gives 31.
            dias_mes = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim MesTiene31Dias As Integer = 0
            ' The extra day is added only when all five conditions hold: a 31-day month, a
            ' Categoria starting with Q, a period that closes the month, a worker type starting
            ' with C, and PagoConfianza set. And does not short-circuit, so every operand is
            ' evaluated even when an earlier one is false.
            If dias_mes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                MesTiene31Dias = 1
            End If
            ' The year of service: the years completed by the period end, plus one. Hired 31
            ' December with the period ending 15 January of the next year gives 0 + 1 = 1.
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The filter is built as text, with antiguedad compared as a quoted value against the
            ' trimmed worker type.
            rowsTABLA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rowsTABLA.Length > 0 Then
                ' Only the first matching row is used. Dividing with / gives a Double, so 15/365
                ' is not truncated to 0.
                AGUI = (CInt(rowsTABLA(0).Item("dias_aguinaldo")) / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + MesTiene31Dias) * mTRABAJADOR.SueldoDiario
            End If
            ' Written even when no row matched, so AGUI becomes 0 rather than keeping an earlier
            ' value.
            CONCEPTOS("AGUI").Total = AGUI
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Same steps as the AGUI provision, but using the dias_vacaciones column and writing to PVAC.
    ''' For example, 12 days, 15 paid days and SueldoDiario 400 give 12/365 × 15 × 400 ≈ 197.26.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rowsTABLA As DataRow()
        'DATOS
        Dim PVAC As Double
        Dim antiguedad As Integer
        Dim dias_mes As Integer

        Try
            'SE INICIALIZA LA FUNCION
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            dias_mes = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim MesTiene31Dias As Integer = 0
            If dias_mes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                MesTiene31Dias = 1
            End If
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rowsTABLA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rowsTABLA.Length > 0 Then
                PVAC = (CInt(rowsTABLA(0).Item("dias_vacaciones")) / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + MesTiene31Dias) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PVAC").Total = PVAC
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Prorates the vacation days like PVAC but without the extra 31st day, then applies
    ''' porcentaje_prima as a percent. For example, 12 days, 15 paid days, SueldoDiario 400 and 25
    ''' percent give 197.26 × 0.25 ≈ 49.32.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim rowsTABLA As DataRow()
        'DATOS
        Dim PROPV As Double
        Dim antiguedad As Integer

        Try
            'SE INICIALIZA LA FUNCION
            CONCEPTOS = mCONCEPTOS
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            rowsTABLA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If rowsTABLA.Length > 0 Then
                ' Both row items are converted implicitly. A DBNull in either throws, the error is
                ' shown, and PROPV is not written.
                Dim dias_vac As Integer = rowsTABLA(0).Item("dias_vacaciones")
                Dim PorcPrima As Double = rowsTABLA(0).Item("porcentaje_prima")
                PROPV = (dias_vac / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcPrima / 100)
            End If
            CONCEPTOS("PROPV").Total = PROPV
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Charges 2 percent of SueldoIntegrado for each day of the period, plus the possible extra
    ''' day, minus DAUS. For example, SueldoIntegrado 500, 15 days, no extra day and 2 absences give
    ''' 500 × 13 × 0.02 = 130.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        'DATOS
        Dim SAR As Double
        Dim dias_mes As Integer
        Dim DaUs As Integer
        Try
            'SE INICIALIZA LA FUNCION
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            dias_mes = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim MesTiene31Dias As Integer = 0
            If dias_mes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                MesTiene31Dias = 1
            End If
            ' DAUS must already be set; c_NO_CALCULADO_INCAPACITADO fills it from DiasAusentismo.
            ' Assigning to an Integer rounds a fractional total to the nearest whole number, with
            ' halves going to the even value.
            DaUs = CONCEPTOS("DAUS").Total
            SAR = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + MesTiene31Dias - DaUs) * 0.02
            CONCEPTOS("SAR").Total = SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Writes the fixed 210 to AYDE only for an active worker of type SAB at company 003 and branch
    ''' 043. In every other case AYDE is not touched and keeps its existing Total.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        'DATOS
        Dim AYDE As Double
        Try
            'SE INICIALIZA LA FUNCION
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            If TRABAJADOR.Activo = True Then
                If TRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                    If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                        AYDE = 210
                        CONCEPTOS("AYDE").Total = AYDE
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Adds each concept of type P with Totaliza into PERC, and each type P concept of class AJUSTE
    ''' into NOGR. A concept that meets both tests is counted in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO

        Try
            ' Zeroing first makes a repeated call give the same sums instead of adding onto the
            ' previous ones.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += CONCEPTO.Total
                End If
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern for deductions: every type D concept with Totaliza is added into
    ''' DEDU after DEDU is zeroed.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO

        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must be summed first. All three payment concepts are
    ''' cleared, then the whole net goes to TARJ, CHEQ or TOTA according to TipoPago in upper case.
    ''' Any other TipoPago leaves all three at 0. For example, PERC 5000, DEDU 1200 and TipoPago
    ''' cheque give CHEQ 3800.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TOTAL As Double

        Try
            'SE INICIALIZA LA FUNCION
            CONCEPTOS = mCONCEPTOS

            TOTAL = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            CONCEPTOS("CHEQ").Total = 0
            CONCEPTOS("TOTA").Total = 0
            CONCEPTOS("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CONCEPTOS("TARJ").Total = TOTAL

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CONCEPTOS("CHEQ").Total = TOTAL

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CONCEPTOS("TOTA").Total = TOTAL

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Same split as c_CHEQ_NOMINA_ELECTRONICA_, with an overdraft step added that runs only when
    ''' DEDU is nonzero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TOTAL As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Try
            'SE INICIALIZA LA FUNCION
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            TOTAL = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            If CONCEPTOS("DEDU").Total <> 0 Then
                ' CreaSobreGiro receives the signed net, whether negative or not, together with
                ' the worker key, the current sequence and the period key.
                CLS_CONCEPTO.CreaSobreGiro(TRABAJADOR.Clave.Trim, PERIODO.SecuenciaActual, TOTAL, PERIODO.Clave.Trim)
                ' SGIRO holds the shortfall as a positive number: a net of -300 gives 300, and a
                ' net of zero or more gives 0. When DEDU is 0, SGIRO is left untouched.
                If TOTAL < 0 Then
                    Dim tmp As Double = TOTAL * -1
                    CONCEPTOS("SGIRO").Total = tmp
                Else
                    CONCEPTOS("SGIRO").Total = 0
                End If
            End If
            CONCEPTOS("CHEQ").Total = 0
            CONCEPTOS("TOTA").Total = 0
            CONCEPTOS("TARJ").Total = 0

            ' The net is written to the payment concept even when it is negative.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                CONCEPTOS("TARJ").Total = TOTAL

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                CONCEPTOS("CHEQ").Total = TOTAL

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CONCEPTOS("TOTA").Total = TOTAL

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Only for TARJETA or CHEQUE, CHEQ1 is PERC minus the totals of concepts 51, 59, 65 and REDO,
    ''' rather than minus DEDU. For any other TipoPago, CHEQ1 is not written.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                CONCEPTOS = mCONCEPTOS
                CONCEPTOS("CHEQ1").Total = CONCEPTOS("PERC").Total - (CONCEPTOS("51").Total + CONCEPTOS("59").Total + CONCEPTOS("65").Total + CONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Writes only TOTA, and only for EFECTIVO. Other payment concepts keep their values.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                CONCEPTOS = mCONCEPTOS
                CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Sums the Exento field, not Total, of every type P concept whose Total is nonzero, so an
    ''' exempt amount on a zero-total concept is skipped. Unlike PERC, Totaliza is not checked.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Dim SumadeTodosExentosNomina As Double
        Try
            SumadeTodosExentosNomina = 0
            For Each CONCEPTO In mCONCEPTOS
                If CONCEPTO.TipoConcepto.Trim = "P" And Not CONCEPTO.Total = 0 Then
                    SumadeTodosExentosNomina += CONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = SumadeTodosExentosNomina
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN using FactorSubcidio as a percent: EXEN 1000 and factor 80 give EXDED 800 and
    ''' EXNDE 200. A factor of 0 skips the split and leaves EXDED and EXNDE as they were. EXEN must
    ''' be summed before this runs.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim FactorEfectivoSubsidio As Double
        Dim ExenDed As Double
        Dim ExenNoDed As Double
        Try
            CONCEPTOS = mCONCEPTOS
            If gPARAMS02.FactorSubcidio <> 0 Then
                FactorEfectivoSubsidio = (gPARAMS02.FactorSubcidio / 100)
                ExenDed = CONCEPTOS("EXEN").Total * FactorEfectivoSubsidio
                ExenNoDed = CONCEPTOS("EXEN").Total - ExenDed
                CONCEPTOS("EXDED").Total = ExenDed
                CONCEPTOS("EXNDE").Total = ExenNoDed
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message())
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PERCEPCION GRAVADA
        Try
            ' Passes the same arguments to GENERA_PERCEPCION_GRAVADA_; any error from it is shown
            ' under this method's name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Zeroes 2%SN, B2%N and BIETU, then adds each concept whose key appears in one of the two
    ''' comma lists in gPARAMS02. For the payroll tax, a concept must also be type P, nonzero and
    ''' Totaliza. For example, at a rate of 0.02 a listed concept of 1000 adds 1000 to B2%N and 20
    ''' to 2%SN.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Dim BuscarConceptoDelPeriodo As String
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                ' The key must be a whole entry of the list (spaces stripped). The trailing comma
                ' means every key in Conceptos2pSn must be followed by a comma, including the
                ' last one, or that key is never matched.
                BuscarConceptoDelPeriodo = CONCEPTO.Clave.Trim & ","
                ' The comma put in front of both the list and the key keeps a key from matching
                ' the tail of a longer one, so 01 does not match inside 101. InStr returns a
                ' position, and any nonzero position counts as True.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & BuscarConceptoDelPeriodo) And CONCEPTO.TipoConcepto.Trim = "P" And Not (CONCEPTO.Total = 0) And CONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += CONCEPTO.Total
                End If
                ' The IETU base matches whole keys and ignores type and Totaliza, so any listed
                ' concept, deductions included, is added.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & CONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Copies the incapacity and absence days from the worker into DINCAP and DAUS. It then clears
    ''' CHEQ for card or cheque pay and TOTA for any other TipoPago; TARJ is not cleared here.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Acts only when 01A has a captured value, and fills 01A, 61 and 50 in that order, because 61
    ''' is derived from 01A and 50 from 61. For each concept, the first nonzero value of Cap1, Cap2
    ''' and Cap3 wins.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        'DATOS
        Dim dias_mes As Integer
        Dim MITAD_DIVISAS As Double
        Dim AlgoEncontrado01A As Double

        Try
            'SE INICIALIZA LA FUNCION
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO
            dias_mes = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            AlgoEncontrado01A = mCONCEPTOS("50").Total
            With CONCEPTOS
                ' Runs only when 01A has some captured value.
                If CONCEPTOS("01A").Cap1 <> 0 Or CONCEPTOS("01A").Cap2 <> 0 Or CONCEPTOS("01A").Cap3 <> 0 Then
                    If CONCEPTOS("01A").Cap1 <> 0 Then
                        ' Cap1 is an amount in foreign currency and is converted with the
                        ' global exchange rate. Cap2 and Cap3 are taken as already converted. For
                        ' example, Cap1 100 at rate 20 gives 2000, and MITAD_DIVISAS 1000.
                        CONCEPTOS("01A").Total = CONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                        MITAD_DIVISAS = CONCEPTOS("01A").Total / 2
                    ElseIf CONCEPTOS("01A").Cap2 <> 0 Then
                        CONCEPTOS("01A").Total = CONCEPTOS("01A").Cap2
                        MITAD_DIVISAS = CONCEPTOS("01A").Total / 2
                    ElseIf CONCEPTOS("01A").Cap3 <> 0 Then
                        CONCEPTOS("01A").Total = CONCEPTOS("01A").Cap3
                        MITAD_DIVISAS = CONCEPTOS("01A").Total / 2
                    End If

                    ' When nothing is captured for 61, it is set to half the 01A amount minus 65A.
                    ' That value is stored in Cap1 and marked as captured, so later calls take the
                    ' Cap1 branch. For example, MITAD_DIVISAS 1000 and 65A 200 give 61 = 800.
                    If CONCEPTOS("61").Cap1 <> 0 Then
                        CONCEPTOS("61").Total = CONCEPTOS("61").Cap1

                    ElseIf CONCEPTOS("61").Cap2 <> 0 Then
                        CONCEPTOS("61").Total = CONCEPTOS("61").Cap2

                    ElseIf CONCEPTOS("61").Cap3 <> 0 Then
                        CONCEPTOS("61").Total = CONCEPTOS("61").Cap3
                    Else
                        CONCEPTOS("61").Total = MITAD_DIVISAS - CONCEPTOS("65A").Total
                        CONCEPTOS("61").Cap1 = CONCEPTOS("61").Total
                        CONCEPTOS("61").Capturado = True
                        CONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' A captured Cap1 already holds the amount net of CHEQ and is used as it is.
                    If CONCEPTOS("50").Cap1 <> 0 Then
                        CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
                        CONCEPTOS("50").Capturado = True
                        CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf CONCEPTOS("50").Cap2 <> 0 Then
                        CONCEPTOS("50").Total = CONCEPTOS("50").Cap2

                    ElseIf CONCEPTOS("50").Cap3 <> 0 Then
                        CONCEPTOS("50").Total = CONCEPTOS("50").Cap3

                    Else
                        ' The amount net of CHEQ is written into Cap1 and marked captured, so
                        ' a later call takes it as it is in the Cap1 branch above. CHEQ must
                        ' already hold this period's value.
                        CONCEPTOS("50").Cap1 = (CONCEPTOS("61").Total - CONCEPTOS("CHEQ").Total)
                        ' Continuing the example, 61 of 800 and CHEQ of 300 give 50 = 500.
                        CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
                        CONCEPTOS("50").Capturado = True
                        CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message())
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            For Each CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message())
        End Try

    End Function

End Class
