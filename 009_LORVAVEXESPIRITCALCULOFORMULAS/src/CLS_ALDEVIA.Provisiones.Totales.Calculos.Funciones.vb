' Computes one period's payroll concept totals for a worker: vacation-premium and SAR provisions,
' perception and deduction sums, net pay routed by payment type, billing subtotals, exempt and
' taxable aggregates, and a foreign-currency payout. Each c_ function takes the worker, the period
' and the shared concept collection, reads other concepts' totals by key and writes its own
' concept's Total back into that same collection, returning Nothing. Call order therefore matters:
' PERC and DEDU must be filled before CHEQ, TOTA or TARJ, GADM before SUBT, and SUBT and IVA
' before TFAC. Any exception is shown in a message box and the remaining steps of that function
' are skipped. Two protected helpers add a concept's taxable part into PGR buckets by regulation
' number and resolve deduction totals from captures or balances.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' The alias points at the same collection, so every write below lands in the caller's
            ' concepts.
            Dim mCONCEPTO_1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Seniority is the completed years of service; the +1 makes the first year 1, so a
            ' December hire with a period ending the next January gives 1.
            Dim Antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' DateDiff by year counts calendar-year boundaries crossed, not anniversaries, so this
            ' step removes the extra year when the last anniversary is still ahead. Example: hired
            ' in October, period ending in March two calendar years later: DateDiff gives 2, plus
            ' 1 is 3; adding 2 years gives October of the ending year, which is after March, so
            ' seniority drops to 2.
            If DateAdd(DateInterval.Year, Antiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then Antiguedad -= 1
            ' Filters the integration table by the worker type and the seniority; the seniority is
            ' compared as a quoted string. With no matching row, Total keeps its default of 0.
            Dim dbVacaciones As System.Data.DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

            Dim Total As Double
            If dbVacaciones.Length > 0 Then
                ' Only the first matching row is used; a DBNull or non-numeric cell fails the
                ' conversion and ends in the Catch.
                Dim Vacaciones As Integer = dbVacaciones(0)("dias_vacaciones")
                Dim Prima As Double = dbVacaciones(0)("porcentaje_prima")

                ' Formula is vacation days / 365 × (DVIG + DVAC + DPEND day counts) × daily wage ×
                ' premium %. Example: 12 days, 15 counted days, wage 400, premium 25 gives 12/365
                ' × 15 × 400 × 0.25 ≈ 49.32.
                Total = (Vacaciones / 365) * (mCONCEPTO_1("DVIG").Total + mCONCEPTO_1("DVAC").Total + mCONCEPTO_1("DPEND").Total) * mTRABAJADOR.SueldoDiario * (Prima / 100)
            End If

            ' Written even when no table row matched, so PROPV becomes 0 instead of keeping an
            ' earlier value.
            mCONCEPTO_1("PROPV").Total = Total

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO_1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Total As Double
            ' Assigning the Double total to an Integer rounds any fractional day count to a whole
            ' number.
            Dim DiasAusencias As Integer = mCONCEPTO_1("DAUS").Total
            ' Example: integrated wage 500, 15 period days, 2 absence days gives 500 × 13 × 0.02 =
            ' 130.
            Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DiasAusencias) * 0.02

            mCONCEPTO_1("SAR").Total = Total

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO_1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCONCEPTO As CLS_CONCEPTO
            ' Reset before summing so a repeated calculation of the same worker does not add onto
            ' the previous result.
            mCONCEPTO_1("PERC").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' Only type "P" concepts flagged Totaliza count; VB's And evaluates both sides, so
                ' TipoConcepto must not be Nothing even when Totaliza is False.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTO_1("PERC").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO_1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO_1("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTO_1("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Upper-casing and trimming make the match ignore case and padding; any other payment
            ' type leaves CHEQ untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim mCONCEPTO_1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                mCONCEPTO_1("CHEQ").Total = mCONCEPTO_1("PERC").Total - mCONCEPTO_1("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim mCONCEPTO_1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Subtracts only concepts 51, 59, 65 and REDO from perceptions rather than the
                ' DEDU total.
                mCONCEPTO_1("CHEQ1").Total = mCONCEPTO_1("PERC").Total - (mCONCEPTO_1("51").Total + mCONCEPTO_1("59").Total + mCONCEPTO_1("65").Total + mCONCEPTO_1("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Cash counterpart of the check/card net: only EFECTIVO workers get TOTA filled.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim mCONCEPTO_1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                mCONCEPTO_1("TOTA").Total = mCONCEPTO_1("PERC").Total - mCONCEPTO_1("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO_1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TotalLiquido As Double
            TotalLiquido = mCONCEPTO_1("PERC").Total - mCONCEPTO_1("DEDU").Total
            ' All three payout concepts are zeroed first so only the one matching the payment type
            ' carries the net; an unrecognized payment type leaves all three at 0.
            mCONCEPTO_1("CHEQ").Total = 0
            mCONCEPTO_1("TOTA").Total = 0
            mCONCEPTO_1("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCONCEPTO_1("TARJ").Total = TotalLiquido

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTO_1("CHEQ").Total = TotalLiquido

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCONCEPTO_1("TOTA").Total = TotalLiquido

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_GADM_GASTOS_ADMINISTRATIVOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                ' A captured value in Cap1 overrides the computed charge.
                If mCONCEPTOS("GADM").Capturado Then
                    mCONCEPTOS("GADM").Total = mCONCEPTOS("GADM").Cap1
                ElseIf RTrim(.ClaveSucursal) <> "9999" Then
                    If gPARAMS02.SocioActivo.Trim = "SI" Then
                        ' Example: concept 01 at 10000 with SocioPorcentaje 8 gives 800.
                        mCONCEPTOS("GADM").Total = mCONCEPTOS("01").Total * (gPARAMS02.SocioPorcentaje / 100)
                    Else
                        mCONCEPTOS("GADM").Total = mCONCEPTOS("01").Total * (gPARAMS02.SocioPorcentaje / 100)
                    End If

                Else
                    mCONCEPTOS("GADM").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_GADM_GASTOS_ADMINISTRATIVOS_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SEGU_SEGURO_ASOCIADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            ' Fixed amounts keyed by Cap1 (1 or 2) and Cap2 (1 to 6); a captured pair outside that
            ' grid leaves SEGU's Total as it was.
            If mCONCEPTOS("SEGU").Capturado Then
                If mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 1 Then
                    mCONCEPTOS("SEGU").Total = 70
                ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 2 Then
                    mCONCEPTOS("SEGU").Total = 130
                ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 3 Then
                    mCONCEPTOS("SEGU").Total = 190
                ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 4 Then
                    mCONCEPTOS("SEGU").Total = 250
                ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 5 Then
                    mCONCEPTOS("SEGU").Total = 310
                ElseIf mCONCEPTOS("SEGU").Cap1 = 1 And mCONCEPTOS("SEGU").Cap2 = 6 Then
                    mCONCEPTOS("SEGU").Total = 370
                ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 1 Then
                    mCONCEPTOS("SEGU").Total = 150
                ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 2 Then
                    mCONCEPTOS("SEGU").Total = 250
                ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 3 Then
                    mCONCEPTOS("SEGU").Total = 350
                ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 4 Then
                    mCONCEPTOS("SEGU").Total = 440
                ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 5 Then
                    mCONCEPTOS("SEGU").Total = 525
                ElseIf mCONCEPTOS("SEGU").Cap1 = 2 And mCONCEPTOS("SEGU").Cap2 = 6 Then
                    mCONCEPTOS("SEGU").Total = 600
                End If

            Else
                mCONCEPTOS("SEGU").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEGU_SEGURO_ASOCIADO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SUBT_SUBTOTAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Depends on GADM having been calculated earlier in the same run.
            mCONCEPTOS("SUBT").Total = mCONCEPTOS("01").Total + mCONCEPTOS("GADM").Total
        Catch ex As Exception
            MessageBox.Show("c_SUBT_SUBTOTAL_ : " & ex.Message)
        End Try
    End Function

    Public Function c_IVA_IVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' IVA is always 0 here, so TFAC ends up equal to SUBT.
            mCONCEPTOS("IVA").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_IVA_IVA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TFAC_TOTALFACTURACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("TFAC").Total = mCONCEPTOS("SUBT").Total + mCONCEPTOS("IVA").Total
        Catch ex As Exception
            MessageBox.Show("c_TFAC_TOTALFACTURACION_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim ExentoNomina As Double = 0

            ' Sums the Exento part of every concept regardless of type, including EXEN's own
            ' current Exento.
            For Each mCONCEPTO In mCONCEPTOS
                ExentoNomina += mCONCEPTO.Exento
            Next

            mCONCEPTOS("EXEN").Total = ExentoNomina

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Errors raised inside GENERA_PERCEPCION_GRAVADA_ are reported under this function's
            ' name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim gConceptos As String
            For Each mCONCEPTO In mCONCEPTOS
                ' The key gets a trailing comma and the list a leading one, so a match is a whole
                ' key: "5" finds ",5," but not ",50,". A key at the end of the list matches only
                ' if the list itself ends with a comma.
                gConceptos = mCONCEPTO.Clave.Trim & ","
                If InStr("," & gPARAMS02.Conceptos2pSn, "," & gConceptos) And (mCONCEPTO.TipoConcepto.Trim = "P") Then
                    ' Accumulates onto whatever 2%SN already holds; the parameter multiplies the
                    ' amount directly, so a rate of 0.02 on a 5000 perception adds 100.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Copies the worker's day counts into the concepts that the SAR and vacation-premium
            ' provisions read.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Clears the payout for the worker's payment type; anything other than TARJETA or
            ' CHEQUE clears TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mPERIODO_1 As CLS_PERIODO = mPERIODO
            Dim mCONCEPTO_1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim dias_del_mes As Integer = DateTime.DaysInMonth(Year(mPERIODO_1.FechaInicial), Month(mPERIODO_1.FechaInicial))
            Dim sueldo_pagar As Double = mCONCEPTO_1("50").Total

            ' With all three captures at 0 nothing is computed and concepts 01A, 61 and 50 keep
            ' their totals.
            If mCONCEPTO_1("01A").Cap1 = 0 Then
                If mCONCEPTO_1("01A").Cap2 = 0 Then
                    If mCONCEPTO_1("01A").Cap3 = 0 Then
                        Exit Try
                    End If
                End If
            End If

            Dim sueldo_diario_dolares As Double

            ' A non-zero capture counts as True. Cap1 is an amount converted with the exchange
            ' rate, while Cap3 is taken as-is; half of the result becomes the value used for
            ' concept 61. If only Cap2 is set, neither branch runs and that value stays 0.
            If mCONCEPTO_1("01A").Cap1 Then
                mCONCEPTO_1("01A").Total = mCONCEPTO_1("01A").Cap1 * gPARAMS02.TipoCambio
                sueldo_diario_dolares = mCONCEPTO_1("01A").Total / 2

            ElseIf mCONCEPTO_1("01A").Cap3 Then
                mCONCEPTO_1("01A").Total = mCONCEPTO_1("01A").Cap3
                sueldo_diario_dolares = mCONCEPTO_1("01A").Total / 2
            End If

            ' Concept 61 takes its first non-zero capture; otherwise it is derived below.
            If mCONCEPTO_1("61").Cap1 Then
                mCONCEPTO_1("61").Total = mCONCEPTO_1("61").Cap1

            ElseIf mCONCEPTO_1("61").Cap2 Then
                mCONCEPTO_1("61").Total = mCONCEPTO_1("61").Cap2

            ElseIf mCONCEPTO_1("61").Cap3 Then
                mCONCEPTO_1("61").Total = mCONCEPTO_1("61").Cap3

            Else
                ' Example: Cap1 100 at exchange rate 17 makes 01A 1700, half is 850, and with 65A
                ' at 50 concept 61 is 800.
                mCONCEPTO_1("61").Total = sueldo_diario_dolares - mCONCEPTO_1("65A").Total
                ' Storing the derived value as a capture with an incidence means later runs take
                ' the Cap1 branch instead of recalculating.
                mCONCEPTO_1("61").Cap1 = mCONCEPTO_1("61").Total
                mCONCEPTO_1("61").Capturado = True
                mCONCEPTO_1("61").InsertIncidencia(mTRABAJADOR.Clave)

            End If

            If mCONCEPTO_1("50").Cap1 Then
                ' Cap1 is overwritten with Cap1 minus CHEQ, so the stored capture already has the
                ' check amount taken off for any later run.
                mCONCEPTO_1("50").Cap1 = mCONCEPTO_1("50").Cap1 - mCONCEPTO_1("CHEQ").Total
                mCONCEPTO_1("50").Total = mCONCEPTO_1("50").Cap1
                mCONCEPTO_1("50").Capturado = True
                mCONCEPTO_1("50").InsertIncidencia(mTRABAJADOR.Clave)

            ElseIf mCONCEPTO_1("50").Cap2 Then
                mCONCEPTO_1("50").Total = mCONCEPTO_1("50").Cap2

            ElseIf mCONCEPTO_1("50").Cap3 Then
                mCONCEPTO_1("50").Total = mCONCEPTO_1("50").Cap3

            Else
                ' Example: 61 at 800 and CHEQ at 300 give 500, saved as Cap1 so later runs reuse
                ' it.
                mCONCEPTO_1("50").Cap1 = mCONCEPTO_1("61").Total - mCONCEPTO_1("CHEQ").Total
                mCONCEPTO_1("50").Total = mCONCEPTO_1("50").Cap1
                mCONCEPTO_1("50").Capturado = True
                mCONCEPTO_1("50").InsertIncidencia(mTRABAJADOR.Clave)

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only regulations 80, 86 and 79 feed PGR1, PGR2 and PGR3; other values are ignored.
            ' The taxable part is Total minus Exento, e.g. 1000 with 300 exempt under 86 adds 700
            ' to PGR2. Buckets are never reset here, so the caller must zero them first.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try

    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
  ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS

                ' ToUpper lets a lower-case "d" count as a deduction.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then

                    ' For a captured deduction the first non-zero capture wins, in the order Cap1,
                    ' Cap2, Cap3; all zero gives 0.
                    If mCONCEPTO.Capturado Then

                        'Prioridades de los Capturas..... 
                        If mCONCEPTO.Cap1 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1

                        ElseIf mCONCEPTO.Cap2 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2

                        ElseIf mCONCEPTO.Cap3 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3

                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' An uncaptured deduction is recalculated from balances only when
                        ' AplicaSaldos is set and the concept manages a balance; otherwise its
                        ' Total is left as it was.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If

                    ' Every deduction, captured or not, is cleared of exempt and taxable parts, so
                    ' the EXEN sum and the PGR buckets see zero from deductions.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try
    End Sub


End Class
