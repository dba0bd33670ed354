' Computes one worker's payroll figures for a period: provisions, sums of perception and deduction
' concepts, net pay by payment type, exempt totals, payroll-tax bases and foreign-currency
' captures. Each method takes the worker, the period and the concept collection, reads the Total
' or captures of other concepts by key, and writes its result into the Total of a target concept
' instead of returning it. Results chain through that shared collection: the net-pay methods read
' PERC and DEDU, and the SAR provision reads DAUS, so those sources must be filled earlier in the
' same pass or stale values are used. Every method catches its own exception and shows it in a
' message box, so a failing step leaves its target as it was and later steps go on.
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

#Region "PARTE_14"
#Region "PROVISIONES SOBRE NOMINA"
    '__________________________________________________________________
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mc_dnom = mCONCEPTOS
            Dim mc_trab = mTRABAJADOR
            Dim mc_per = mPERIODO

            ' Days in the month where the period starts, used only to detect 31-day months.
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mc_per.FechaInicial), Month(mc_per.FechaInicial))

            Dim AdicionQUIN As Integer = 0
            ' One extra paid day is added only when all five tests hold: a 31-day month, a period
            ' category starting with "Q", IsMesFin set, a worker type starting with "C", and the
            ' PagoConfianza parameter on. Plain And evaluates every operand, even after one is
            ' false.
            If DiasMes = 31 And Mid(mc_per.Categoria, 1, 1) = "Q" And mc_per.IsMesFin And Mid(mc_trab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AdicionQUIN = 1
            End If

            ' Completed years at the period end, plus one, so the first year is 1. Someone
            ' hired in December with a period ending the next January gets 0 + 1 = 1.
            Dim mAntig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Finds the integration row for the worker type and the seniority year; doubling
            ' single quotes keeps the type a valid literal inside the filter expression. The first
            ' matching row is used.
            Dim s = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & mAntig & "'")
            Dim importe As Double
            ' With no matching row importe stays 0, so AGUI is overwritten with zero, not left as
            ' it was.
            If s.Length > 0 Then
                ' Annual days prorated by days paid times daily wage. With 15 days, DNOM 15, DPEND
                ' 0, no extra day and SueldoDiario 300: 15 / 365 * 15 * 300 ≈ 184.93. The /
                ' operator divides in floating point, so no whole-number truncation happens.
                importe = CInt(s(0).Item("dias_aguinaldo")) / 365 * (mc_dnom("DNOM").Total + mc_dnom("DPEND").Total + AdicionQUIN) * mTRABAJADOR.SueldoDiario
            End If

            mc_dnom("AGUI").Total = importe

        Catch er As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & er.Message)
        End Try
    End Function
    '__________________________________________________________________
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mc_dnom = mCONCEPTOS
            Dim mc_trab = mTRABAJADOR
            Dim mc_per = mPERIODO

            ' Same day-count, extra-day, seniority and table steps as the AGUI provision; a change
            ' to one usually needs making in the other.
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mc_per.FechaInicial), Month(mc_per.FechaInicial))

            Dim AdicionQUIN As Integer = 0
            If DiasMes = 31 And Mid(mc_per.Categoria, 1, 1) = "Q" And mc_per.IsMesFin And Mid(mc_trab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AdicionQUIN = 1
            End If

            Dim mAntig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim s = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & mAntig & "'")
            Dim importe As Double
            If s.Length > 0 Then
                ' Same proration with dias_vacaciones. With 12 days, DNOM 15 plus the extra day
                ' (16) and SueldoDiario 200: 12 / 365 * 16 * 200 ≈ 105.21.
                importe = CInt(s(0).Item("dias_vacaciones")) / 365 * (mc_dnom("DNOM").Total + mc_dnom("DPEND").Total + AdicionQUIN) * mTRABAJADOR.SueldoDiario
            End If

            ' Set to zero when no table row matched.
            mc_dnom("PVAC").Total = importe

        Catch er As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & er.Message)
        End Try
    End Function
    '__________________________________________________________________
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mc_dnom = mCONCEPTOS
            ' Unlike the two provisions above, this one adds no extra day for 31-day months.
            Dim mAntig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim s = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & mAntig & "'")
            Dim importe As Double
            If s.Length > 0 Then
                Dim DiasVac As Integer = CInt(s(0).Item("dias_vacaciones"))
                Dim FactorPrima As Double = CDbl(s(0).Item("porcentaje_prima"))
                ' porcentaje_prima is a percentage, hence the division by 100. With 12 days, DNOM
                ' 15, DPEND 0, SueldoDiario 200 and 25: 12 / 365 * 15 * 200 * 0.25 ≈ 24.66.
                importe = (DiasVac / 365) * (mc_dnom("DNOM").Total + mc_dnom("DPEND").Total) * mTRABAJADOR.SueldoDiario * (FactorPrima / 100)
            End If

            mc_dnom("PROPV").Total = importe

        Catch er As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & er.Message)
        End Try
    End Function

    '__________________________________________________________________
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mc_dnom = mCONCEPTOS
            Dim mc_trab = mTRABAJADOR
            Dim mc_per = mPERIODO

            Dim DiasMes As Integer = Date.DaysInMonth(Year(mc_per.FechaInicial), Month(mc_per.FechaInicial))

            Dim AdicionQUIN As Integer = 0
            If DiasMes = 31 And Mid(mc_per.Categoria, 1, 1) = "Q" And mc_per.IsMesFin And Mid(mc_trab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AdicionQUIN = 1
            End If

            ' DAUS is filled by c_NO_CALCULADO_INCAPACITADO from the worker's absence days;
            ' storing it in an Integer rounds a fractional total to a whole number.
            Dim Fausentismo As Integer = mc_dnom("DAUS").Total

            ' Two percent of the integrated wage over days paid less absences. With
            ' SueldoIntegrado 400, 15 days, one extra day and 2 absences: 400 * 14 * 0.02 = 112.
            ' Absences above the paid days give a negative amount.
            Dim importe As Double = mTRABAJADOR.SueldoIntegrado * (mc_per.Dias + AdicionQUIN - Fausentismo) * 0.02
            mc_dnom("SAR").Total = importe

        Catch er As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & er.Message)
        End Try
    End Function
    '__________________________________________________________________
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mc_dnom = mCONCEPTOS
            Dim mc_trab = mTRABAJADOR

            ' The fixed amount applies only to an active worker of type "SAB" at company "003" and
            ' branch "043"; for anyone else AYDE is not reset and keeps its prior Total.
            If mc_trab.Activo AndAlso mc_trab.TipoTrabajador.Trim = "SAB" _
                AndAlso (mc_trab.ClaveCompania.Trim = "003" _
                And mc_trab.ClaveSucursal.Trim = "043") Then
                mc_dnom("AYDE").Total = 210
            End If

        Catch er As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & er.Message)
        End Try
    End Function
#End Region
#Region "PERCEPCIONES/DEDUCCIONES"
    '__________________________________________________________________
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            ' Both accumulators are zeroed first so running the method again does not double the
            ' sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' PERC sums perception concepts marked Totaliza; concepts with Totaliza off are
                ' left out.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                ' NOGR gathers perceptions of class "AJUSTE" whether or not they are marked
                ' Totaliza, so one concept can count in both sums.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch er As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & er.Message)
        End Try
    End Function
    '__________________________________________________________________
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            ' Zeroed before summing for the same rerun reason as PERC.
            mCONCEPTOS("DEDU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If

            Next
        Catch er As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & er.Message)
        End Try

    End Function

#End Region
#Region "CALCULO_CHEQ"
    '__________________________________________________________________
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mc_dnom = mCONCEPTOS
            ' Net pay must be computed after PERC and DEDU are refreshed. A negative net is passed
            ' through unchanged.
            Dim neto As Double = mc_dnom("PERC").Total - mc_dnom("DEDU").Total

            ' All three destinations are cleared so at most one holds the net; a payment type
            ' other than the three below leaves all at zero.
            mc_dnom("CHEQ").Total = 0
            mc_dnom("TOTA").Total = 0
            mc_dnom("TARJ").Total = 0

            ' Compared in upper case after trimming, so "Tarjeta " matches.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mc_dnom("TARJ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mc_dnom("CHEQ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mc_dnom("TOTA").Total = neto
            End If

        Catch er As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & er.Message)
        End Try

    End Function
    '__________________________________________________________________
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mc_dnom = mCONCEPTOS
            Dim mc_trab = mTRABAJADOR
            Dim mc_per = mPERIODO

            Dim neto As Double = mc_dnom("PERC").Total - mc_dnom("DEDU").Total

            ' The overdraft step runs only when there are deductions; with DEDU at zero, SGIRO is
            ' not touched and keeps its earlier value.
            If mc_dnom("DEDU").Total <> 0 Then

                ' Passes the worker key, the period's current sequence, the signed net and the
                ' period key; the call is made for positive nets too.
                CLS_CONCEPTO.CreaSobreGiro(mc_trab.Clave.Trim, mc_per.SecuenciaActual, neto, mc_per.Clave.Trim)

                ' SGIRO holds the shortfall as a positive figure. PERC 1000 and DEDU 1300 give net
                ' -300, so SGIRO is 300 while the pay destination below still receives -300.
                If neto < 0 Then
                    Dim c As Double = neto * (-1)
                    mc_dnom("SGIRO").Total = c
                Else
                    mc_dnom("SGIRO").Total = 0
                End If
            End If

            mc_dnom("CHEQ").Total = 0
            mc_dnom("TOTA").Total = 0
            mc_dnom("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mc_dnom("TARJ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mc_dnom("CHEQ").Total = neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mc_dnom("TOTA").Total = neto
            End If

        Catch er As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & er.Message)
        End Try

    End Function
    '__________________________________________________________________
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Only card and cheque payees get CHEQ1; for others it keeps its previous Total.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim mc_dnom = mCONCEPTOS
                ' Perceptions less four fixed concepts rather than less DEDU, so other deductions
                ' do not reduce this figure.
                mc_dnom("CHEQ1").Total = mc_dnom("PERC").Total - (mc_dnom("51").Total + mc_dnom("59").Total + _
                                                                  mc_dnom("65").Total + mc_dnom("REDO").Total)
            End If

        Catch er As Exception
            MessageBox.Show("c_CHEQ1_ : " & er.Message)
        End Try

    End Function
    '__________________________________________________________________
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Only cash payees are written; for others TOTA is left unchanged, not cleared.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim mc_dnom = mCONCEPTOS
                mc_dnom("TOTA").Total = mc_dnom("PERC").Total - mc_dnom("DEDU").Total
            End If

        Catch er As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & er.Message)
        End Try
    End Function
#End Region
#Region "EXENTOS/PERCEPCION GRAVADA"
    '__________________________________________________________________
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            Dim mEXENTOS As Double = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' Exempt parts of nonzero perceptions count, and concept "49" counts whatever its
                ' type or total.
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    mEXENTOS += mCONCEPTO.Exento
                End If
            Next

            ' The sum is built in a local, so EXEN is overwritten even when nothing qualifies.
            mCONCEPTOS("EXEN").Total = mEXENTOS

        Catch er As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & er.Message)
        End Try
    End Function
    '__________________________________________________________________
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mc_dnom = mCONCEPTOS
            ' Both totals are simply forced to zero on every run.
            mc_dnom("EXDED").Total = 0
            mc_dnom("EXNDE").Total = 0

        Catch er As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & er.Message)
        End Try
    End Function
    '__________________________________________________________________
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Any exception raised inside the delegate is reported under this method's name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch er As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & er.Message)
        End Try
    End Function
#End Region
    '__________________________________________________________________
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim cadena As String
        Try

            ' All three accumulators are reset first so reruns do not add up twice.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                cadena = mCONCEPTO.Clave.Trim & ","
                ' Wrapping with commas tests for a whole key: spaces are removed and a comma is
                ' put in front, so ",05," matches the list "01,05," but ",5," does not. InStr
                ' gives a position, and any nonzero position counts as true.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & cadena) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True Then
                    ' 2%SN receives the concept times the configured factor and B2%N receives the
                    ' untouched base, so the two stay consistent.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' The IETU list gets a comma at both ends, and membership alone decides, with no
                ' type, Totaliza or nonzero test.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next

        Catch er As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & er.Message)
        End Try

    End Function
    '__________________________________________________________________
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' These day counts feed later steps; DAUS is read by the SAR provision.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque payees have CHEQ cleared; every other payment type, including
            ' unknown ones, has TOTA cleared.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch er As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & er.Message)
        End Try

    End Function
    '__________________________________________________________________
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mc_trab = mTRABAJADOR
            Dim mc_per = mPERIODO
            Dim mc_dnom = mCONCEPTOS

            Dim DiasMes As Integer = Date.DaysInMonth(Year(mc_per.FechaInicial), Month(mc_per.FechaInicial))

            Dim mDNOM As Double = mc_dnom("50").Total
            Dim d As Double

            ' Nothing here runs unless some 01A capture is nonzero. Cap1 is converted at
            ' TipoCambio: 100 at 20 gives 2000, so d is 1000. Cap2 and Cap3 are taken as
            ' is.
            If mc_dnom("01A").Cap1 <> 0 Or mc_dnom("01A").Cap2 <> 0 Or mc_dnom("01A").Cap3 <> 0 Then
                ' Captures are tried in order Cap1, Cap2, Cap3 and the first nonzero one wins;
                ' only Cap1 is multiplied by the exchange rate. In every branch d is half the
                ' resulting total.
                If mc_dnom("01A").Cap1 <> 0 Then
                    mc_dnom("01A").Total = mc_dnom("01A").Cap1 * gPARAMS02.TipoCambio
                    d = mc_dnom("01A").Total / 2
                ElseIf mc_dnom("01A").Cap2 <> 0 Then
                    mc_dnom("01A").Total = mc_dnom("01A").Cap2
                    d = mc_dnom("01A").Total / 2
                ElseIf mc_dnom("01A").Cap3 <> 0 Then
                    mc_dnom("01A").Total = mc_dnom("01A").Cap3
                    d = mc_dnom("01A").Total / 2
                End If

                ' Concept 61 uses its own first nonzero capture when one exists.
                If mc_dnom("61").Cap1 <> 0 Then
                    mc_dnom("61").Total = mc_dnom("61").Cap1
                ElseIf mc_dnom("61").Cap2 <> 0 Then
                    mc_dnom("61").Total = mc_dnom("61").Cap2
                ElseIf mc_dnom("61").Cap3 <> 0 Then
                    mc_dnom("61").Total = mc_dnom("61").Cap3
                Else
                    ' Otherwise 61 is derived: with d 1000 and 65A at 200, 61 becomes 800. The
                    ' figure is written back to Cap1, flagged as captured and stored as an
                    ' incidence, so a later run takes the Cap1 branch and reuses it.
                    mc_dnom("61").Total = d - mc_dnom("65A").Total
                    mc_dnom("61").Cap1 = mc_dnom("61").Total
                    mc_dnom("61").Capturado = True
                    mc_dnom("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If mc_dnom("50").Cap1 <> 0 Then
                    ' The stored capture already holds the amount net of CHEQ, so it is used as
                    ' it is and saved as an incidence.
                    mc_dnom("50").Total = mc_dnom("50").Cap1
                    mc_dnom("50").Capturado = True
                    mc_dnom("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf mc_dnom("50").Cap2 <> 0 Then
                    mc_dnom("50").Total = mc_dnom("50").Cap2
                ElseIf mc_dnom("50").Cap3 <> 0 Then
                    mc_dnom("50").Total = mc_dnom("50").Cap3
                Else
                    ' Derived from 61 less CHEQ, so CHEQ must already be computed: 61 at 800 and
                    ' CHEQ at 300 give 500. It is stored like 61 so a rerun keeps it.
                    mc_dnom("50").Cap1 = mc_dnom("61").Total - mc_dnom("CHEQ").Total
                    mc_dnom("50").Total = mc_dnom("50").Cap1
                    mc_dnom("50").Capturado = True
                    mc_dnom("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If

        Catch er As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & er.Message)
        End Try
    End Function
    '__________________________________________________________________
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next

        Catch er As Exception
            MessageBox.Show("c_IETU() : " & er.Message)
        End Try
    End Function
#End Region
End Class
