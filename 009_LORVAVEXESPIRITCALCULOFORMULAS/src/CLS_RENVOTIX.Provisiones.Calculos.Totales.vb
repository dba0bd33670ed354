' Computes derived payroll concepts for one worker and period. These are provisions priced from
' the daily or integrated salary and the days in DNOM and DPEND, sums of perceptions and
' deductions, net pay routed by payment type, exempt amounts, percentage bases and a
' foreign-currency concept. Every method reads and writes one CLS_COLLECTION_CONCEPTOS keyed by
' concept code, plus the global gPARAMS02 settings, and the provisions also read the
' dbTIPOSINTEGRACION table. Results pass through that collection, so call order matters: the
' net-pay methods read PERC and DEDU, so c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run
' first. Each method catches its own exceptions and shows them in a message box, so a failure
' skips the rest of that method and returns normally.
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms
Imports LORVAVEX.BASE

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Writes AGUI as the yearly dias_aguinaldo from dbTIPOSINTEGRACION, prorated over DNOM plus
    ''' DPEND days and priced at SueldoDiario. Example: dias_aguinaldo 15, DNOM 15, DPEND 0, one
    ''' extra day and SueldoDiario 300 give 15/365 × 16 × 300 ≈ 197.26.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            ' Counts the days in the month where the period starts. Only a 31-day month can add
            ' the extra day below.
            Dim vATRASO_INCAPACIDAD As Integer = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            Dim vATRASO_AUSENTISMO As Integer = 0
            Dim vANOS As Integer
            Dim vIMPORTE As Double
            Dim vPAR_FALTANTES() As DataRow
            ' Adds one day to the prorated days only when all of these hold: the starting month
            ' has 31 days, the category starts with "Q", the period is IsMesFin, the worker type
            ' starts with "C" and gPARAMS02.PagoConfianza is set.
            If vATRASO_INCAPACIDAD = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                vATRASO_AUSENTISMO = 1
            End If

            ' Seniority is the completed years of service; +1 makes the first year 1. Hired in
            ' December with a period ending the next January gives seniority 1.
            vANOS = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up the row for the worker's type and seniority. Single quotes in the type are
            ' doubled so the DataTable filter stays valid, and seniority is compared as quoted
            ' text.
            vPAR_FALTANTES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vANOS & "'")

            ' When several rows match, only the first is used.
            If vPAR_FALTANTES.Length > 0 Then
                vIMPORTE = (CInt(vPAR_FALTANTES(0).Item("dias_aguinaldo")) / 365.0) * (vCONCEPTOS.Item("DNOM").Total + vCONCEPTOS.Item("DPEND").Total + vATRASO_AUSENTISMO) * mTRABAJADOR.SueldoDiario
            End If

            ' With no matching row vIMPORTE keeps its default 0, so AGUI is overwritten with 0
            ' rather than left unchanged.
            vCONCEPTOS.Item("AGUI").Total = vIMPORTE

        Catch ex As Exception
            ' An exception anywhere above skips the assignment, so AGUI keeps whatever total it
            ' had.
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same proration and extra day as c_AGUI_PROVISION_AGUINALDO_, but reads
    ''' dias_vacaciones and writes PVAC. Example: 12 days, DNOM 15, no extra day and SueldoDiario
    ''' 300 give 12/365 × 15 × 300 ≈ 147.95.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vATRASO_INCAPACIDAD As Integer = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            Dim vATRASO_AUSENTISMO As Integer = 0
            Dim vANOS As Integer
            Dim vIMPORTE As Double
            Dim vPAR_FALTANTES() As DataRow

            If vATRASO_INCAPACIDAD = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                vATRASO_AUSENTISMO = 1
            End If

            vANOS = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            vPAR_FALTANTES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vANOS & "'")

            If vPAR_FALTANTES.Length > 0 Then
                vIMPORTE = (CInt(vPAR_FALTANTES(0).Item("dias_vacaciones")) / 365.0) * (vCONCEPTOS.Item("DNOM").Total + vCONCEPTOS.Item("DPEND").Total + vATRASO_AUSENTISMO) * mTRABAJADOR.SueldoDiario
            End If

            ' A missing row again leaves vIMPORTE at 0, which overwrites PVAC.
            vCONCEPTOS.Item("PVAC").Total = vIMPORTE

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the vacation days without the extra day and then applies porcentaje_prima as a
    ''' percentage. Without a matching row, PROPV is set to 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vANOS As Integer
            Dim vIMPORTE As Double
            Dim vPAR_FALTANTES() As DataRow

            vANOS = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            vPAR_FALTANTES = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vANOS & "'")

            If vPAR_FALTANTES.Length > 0 Then
                ' Assigning row items to typed locals converts them implicitly, so a DBNull cell
                ' throws into the Catch and leaves PROPV as it was.
                Dim vDIAS_VACACIONES As Integer = vPAR_FALTANTES(0).Item("dias_vacaciones")
                Dim vPORCENTAJE_PRIMA As Double = vPAR_FALTANTES(0).Item("porcentaje_prima")
                ' Example: dias_vacaciones 12, porcentaje_prima 25, DNOM 15, DPEND 0 and
                ' SueldoDiario 300 give ≈147.95, times 0.25 ≈ 36.99.
                vIMPORTE = ((vDIAS_VACACIONES / 365.0) * (vCONCEPTOS.Item("DNOM").Total + vCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (vPORCENTAJE_PRIMA / 100.0)
            End If

            vCONCEPTOS.Item("PROPV").Total = vIMPORTE

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes SAR as 2% of SueldoIntegrado over the period days, plus the optional extra day,
    ''' less the absence days held in DAUS. No dbTIPOSINTEGRACION row is involved.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vATRASO_INCAPACIDAD As Integer = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            Dim vATRASO_AUSENTISMO As Integer = 0

            If vATRASO_INCAPACIDAD = 31 And Mid(vPERIODO.Categoria, 1, 1) = "Q" And vPERIODO.IsMesFin And Mid(vTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                vATRASO_AUSENTISMO = 1
            End If

            Dim vIMPORTE As Double
            ' Converting the DAUS total to Integer rounds any fraction to a whole number of days.
            Dim vDIAS_ASUENTISMO As Integer = vCONCEPTOS.Item("DAUS").Total
            ' Example: SueldoIntegrado 400, Dias 15, extra day 1 and DAUS 2 give 400 × 14 × 0.02 =
            ' 112.
            vIMPORTE = mTRABAJADOR.SueldoIntegrado * (vPERIODO.Dias + vATRASO_AUSENTISMO - vDIAS_ASUENTISMO) * 0.02
            vCONCEPTOS.Item("SAR").Total = vIMPORTE
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker whose trimmed type, company and branch
    ''' are exactly "SAB", "003" and "043". In every other case AYDE is not touched, so any earlier
    ''' value remains.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If vTRABAJADOR.Activo Then
                If vTRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso (vTRABAJADOR.ClaveCompania.Trim = "003" And vTRABAJADOR.ClaveSucursal.Trim = "043") Then
                    vCONCEPTOS.Item("AYDE").Total = 210
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PERC from every "P" concept flagged Totaliza. It rebuilds NOGR from every "P"
    ''' concept whose ClaseCon is "AJUSTE", whether or not it totalizes.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Zeroing both accumulators first keeps a repeated run from adding onto the previous
            ' sum.
            mCONCEPTOS("PERC").Total = 0.0
            mCONCEPTOS("NOGR").Total = 0.0
            Dim vCONCEPTO As CLS_CONCEPTO
            For Each vCONCEPTO In mCONCEPTOS
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += vCONCEPTO.Total
                End If

                'S21PER.0001 Ajustes al Calculo de Percepciones Noninales
                If vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += vCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU from "D" concepts flagged Totaliza, resetting it first as PERC is.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0.0
            Dim vCONCEPTO As CLS_CONCEPTO
            For Each vCONCEPTO In mCONCEPTOS
                If vCONCEPTO.TipoConcepto.Trim = "D" And vCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += vCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so this must run after both sums. For example, PERC 5000 and
    ''' DEDU 1200 give 3800.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vNETO As Double = vCONCEPTOS.Item("PERC").Total - vCONCEPTOS.Item("DEDU").Total

            ' Clearing all three payment concepts before filling one means a change of payment
            ' type leaves no stale amount behind. A TipoPago other than the three values, after
            ' trimming and upper-casing, leaves all three at 0.
            vCONCEPTOS("CHEQ").Total = 0.0
            vCONCEPTOS("TOTA").Total = 0.0
            vCONCEPTOS("TARJ").Total = 0.0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                vCONCEPTOS.Item("TARJ").Total = vNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                vCONCEPTOS.Item("CHEQ").Total = vNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                vCONCEPTOS.Item("TOTA").Total = vNETO
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Routes net pay like c_CHEQ_NOMINA_ELECTRONICA_. When there are deductions, it also passes
    ''' the net to CLS_CONCEPTO.CreaSobreGiro with the worker and period keys and records any
    ''' shortfall in SGIRO.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vNETO As Double = vCONCEPTOS.Item("PERC").Total - vCONCEPTOS.Item("DEDU").Total

            ' When DEDU is exactly 0, neither CreaSobreGiro nor SGIRO is touched, so SGIRO keeps
            ' its previous value.
            If vCONCEPTOS.Item("DEDU").Total <> 0.0 Then
                CLS_CONCEPTO.CreaSobreGiro(vTRABAJADOR.Clave.Trim, vPERIODO.SecuenciaActual, vNETO, vPERIODO.Clave.Trim)
                If vNETO < 0 Then
                    ' SGIRO holds the shortfall as a positive amount: PERC 1000 and DEDU 1200 give
                    ' a net of -200 and SGIRO 200. A net of 0 or more sets SGIRO to 0.
                    Dim vSOBREGIRO As Double = vNETO * -1
                    vCONCEPTOS.Item("SGIRO").Total = vSOBREGIRO
                Else
                    vCONCEPTOS.Item("SGIRO").Total = 0
                End If
            End If

            vCONCEPTOS("CHEQ").Total = 0.0
            vCONCEPTOS("TOTA").Total = 0.0
            vCONCEPTOS("TARJ").Total = 0.0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                vCONCEPTOS.Item("TARJ").Total = vNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                vCONCEPTOS.Item("CHEQ").Total = vNETO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                vCONCEPTOS.Item("TOTA").Total = vNETO
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payment only, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO, not minus
    ''' DEDU. For example, PERC 5000 with 800, 100, 50 and 0 gives 4050; for other payment types
    ''' CHEQ1 is left as it was.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                vCONCEPTOS.Item("CHEQ1").Total = vCONCEPTOS.Item("PERC").Total - (vCONCEPTOS.Item("51").Total + vCONCEPTOS.Item("59").Total + vCONCEPTOS.Item("65").Total + vCONCEPTOS.Item("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU for cash payment only. Unlike the routing methods, it does not
    ''' clear TOTA for other payment types.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                vCONCEPTOS.Item("TOTA").Total = vCONCEPTOS.Item("PERC").Total - vCONCEPTOS.Item("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Exento amounts of every "P" concept with a nonzero total, plus concept "49"
    ''' whatever its type or total. Starting from a local 0 makes each run replace EXEN rather than
    ''' add to it.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vEXENTOS As Double = 0.0
            For Each vCONCEPTO In mCONCEPTOS
                ' Both tests apply to the same concept, so a "49" concept that also passes the
                ' first test is counted once.
                If (vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Total <> 0) Or vCONCEPTO.Clave.Trim = "49" Then
                    vEXENTOS += vCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = vEXENTOS
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets EXDED and EXNDE to 0 on every call.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            vCONCEPTOS("EXDED").Total = 0.0
            vCONCEPTOS("EXNDE").Total = 0.0
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The work is done in MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_; this wrapper only adds the
    ''' message-box error handling.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears and then accumulates three bases: 2%SN and B2%N from listed "P" concepts, and BIETU
    ''' from concepts listed in gPARAMS02.ConceptosIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vCON As String
            mCONCEPTOS("2%SN").Total = 0.0
            mCONCEPTOS("B2%N").Total = 0.0
            mCONCEPTOS("BIETU").Total = 0.0

            For Each vCONCEPTO In mCONCEPTOS
                ' The key is looked up between commas as a whole entry, so "1" matches neither
                ' "10," nor "11,". Every entry in Conceptos2pSn, including the last, therefore
                ' needs a following comma.
                vCON = vCONCEPTO.Clave.Trim & ","
                ' InStr gives the match position, or 0 when absent, so the combined condition is
                ' nonzero only when the key is found and every other test holds. Spaces are
                ' stripped, so "1, 2," matches like "1,2,".
                If InStr("," & gPARAMS02.Conceptos2pSn.Replace(" ", ""), "," & vCON) And vCONCEPTO.TipoConcepto.Trim = "P" And vCONCEPTO.Total <> 0 And vCONCEPTO.Totaliza Then
                    ' Example: with _2PorcientoSobreNomina at 0.02, a listed concept of 1000 adds
                    ' 20 to 2%SN and 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total += vCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += vCONCEPTO.Total
                End If
                ' The list and the key are wrapped in commas, so a key matches only a whole
                ' entry of ConceptosIETU, with or without a trailing comma.
                If InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & vCONCEPTO.Clave.Trim & ",") Then
                    ' BIETU takes any listed concept, with no check of type, Totaliza or nonzero
                    ' total.
                    mCONCEPTOS("BIETU").Total += vCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies DiasIncapacidad and DiasAusentismo into DINCAP and DAUS. c_SAR_PROVISION_SAR_
    ''' subtracts DAUS, so these days reduce SAR when SAR is computed afterwards.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card and cheque workers get CHEQ cleared; any other TipoPago gets TOTA cleared.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0.0
            Else
                mCONCEPTOS("TOTA").Total = 0.0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    'S.21.46.0006 Nuevo Concepto TC01A Divisas Extranjeras
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vPERIODO As CLS_PERIODO = mPERIODO
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vATRASO_INCAPACIDAD As Integer = DateTime.DaysInMonth(Year(vPERIODO.FechaInicial), Month(vPERIODO.FechaInicial))
            Dim vMONTO50 As Double = vCONCEPTOS.Item("50").Total
            Dim vGRAV_INCAPACIDADES As Double = 0.0
            ' Acts only when at least one of 01A's three captures is nonzero; otherwise 01A, 61
            ' and 50 are left untouched.
            If vCONCEPTOS.Item("01A").Cap1 <> 0 Or vCONCEPTOS.Item("01A").Cap2 <> 0 Or vCONCEPTOS.Item("01A").Cap3 <> 0 Then

                ' Cap1 is converted at gPARAMS02.TipoCambio, while Cap3 is taken as is, and half
                ' the result feeds 61. With only Cap2 set, 01A keeps its total and the half stays
                ' 0.
                If vCONCEPTOS.Item("01A").Cap1 <> 0 Then
                    vCONCEPTOS.Item("01A").Total = vCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    vGRAV_INCAPACIDADES = vCONCEPTOS.Item("01A").Total / 2
                ElseIf vCONCEPTOS.Item("01A").Cap3 <> 0 Then
                    vCONCEPTOS.Item("01A").Total = vCONCEPTOS.Item("01A").Cap3
                    vGRAV_INCAPACIDADES = vCONCEPTOS.Item("01A").Total / 2
                End If

                ' A captured value for 61 wins in the order Cap1, Cap2, Cap3; only when none is
                ' set is it derived.
                If vCONCEPTOS.Item("61").Cap1 <> 0 Then
                    vCONCEPTOS.Item("61").Total = vCONCEPTOS.Item("61").Cap1
                ElseIf vCONCEPTOS.Item("61").Cap2 <> 0 Then
                    vCONCEPTOS.Item("61").Total = vCONCEPTOS.Item("61").Cap2
                ElseIf vCONCEPTOS.Item("61").Cap3 <> 0 Then
                    vCONCEPTOS.Item("61").Total = vCONCEPTOS.Item("61").Cap3
                Else
                    ' Example: Cap1 100 at TipoCambio 20 gives 01A 2000 and a half of 1000, and
                    ' with 65A at 150, 61 becomes 850. Saving it in Cap1 as Capturado makes later
                    ' runs take the Cap1 branch.
                    vCONCEPTOS.Item("61").Total = vGRAV_INCAPACIDADES - vCONCEPTOS.Item("65A").Total
                    vCONCEPTOS.Item("61").Cap1 = vCONCEPTOS.Item("61").Total
                    vCONCEPTOS.Item("61").Capturado = True
                    vCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' A captured Cap1 for 50 is reduced by CHEQ and written back, while Cap2 or Cap3
                ' are used as is.
                If vCONCEPTOS.Item("50").Cap1 <> 0 Then
                    vCONCEPTOS.Item("50").Cap1 = vCONCEPTOS.Item("50").Cap1 - vCONCEPTOS.Item("CHEQ").Total
                    vCONCEPTOS.Item("50").Total = vCONCEPTOS.Item("50").Cap1
                    vCONCEPTOS.Item("50").Capturado = True
                    vCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf vCONCEPTOS.Item("50").Cap2 <> 0 Then
                    vCONCEPTOS.Item("50").Total = vCONCEPTOS.Item("50").Cap2
                ElseIf vCONCEPTOS.Item("50").Cap3 <> 0 Then
                    vCONCEPTOS.Item("50").Total = vCONCEPTOS.Item("50").Cap3
                Else
                    ' Otherwise 50 is 61 less CHEQ, e.g. 850 − 300 = 550, saved as a capture as 61
                    ' is. CHEQ is read as it stands, so it depends on whether net-pay routing ran
                    ' before this.
                    vCONCEPTOS.Item("50").Cap1 = vCONCEPTOS.Item("61").Total - vCONCEPTOS.Item("CHEQ").Total
                    vCONCEPTOS.Item("50").Total = vCONCEPTOS.Item("50").Cap1
                    vCONCEPTOS.Item("50").Capturado = True
                    vCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            For Each vCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, vCONCEPTO.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

End Class
