' Payroll formulas that compute provisions (aguinaldo, vacations, vacation premium, SAR),
' perception and deduction totals, net pay split by payment type, foreign-currency amounts, exempt
' totals and the 2% payroll and IETU bases. Each method takes the worker, the period and the
' concept collection, and writes its results into concept Totals looked up by key rather than
' returning them. Several methods read totals that others must write first.
' c_NO_CALCULADO_INCAPACITADO loads DAUS for c_SAR_PROVISION_SAR_, PERC and DEDU feed the net-pay
' methods, and EXEN feeds c_EXEN_DEDUCIBLE_. Any exception is shown in a message box and the
' method stops, so concepts it had not yet written keep their previous totals.
Imports System.Data.OleDb
Imports CONSOFT_TOOLS.CLS_TOOLS
Imports Durados
Imports Infragistics
Imports LORVAVEX.ESPIRIT.DATA
Imports LORVAVEX.ESPIRIT.MODELO.BITACORAS
Imports LORVAVEX.Nomina.Modelos_Sueldos

Partial Public Class CLS_VELNOTRO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


    'AGUINALDO RECUPERADO
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim _mes_ As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)


                        Dim _dias_mes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim _dia_extra As Integer = 0

                        ' One extra day is added only when the period's start month has 31 days,
                        ' the category starts with "Q", IsMesFin is set, the worker type starts
                        ' with "C" and the global PagoConfianza flag is on. For example, a "Q"
                        ' period that closes a 31-day month for a "C..." worker counts one more
                        ' day.
                        If _dias_mes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                            _dia_extra = 1
                        End If

                        ' Completed years up to the period end, plus one, so a December hire with
                        ' a period ending the next January gets 1.
                        Dim _antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Looks up the integration row for the worker type and seniority year.
                        ' Single quotes in the type are doubled so the DataTable filter expression
                        ' stays valid. Seniority is compared as a quoted value.
                        Dim columnas() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & _antiguedad & "'")

                        Dim _total As Double
                        ' If no row matches, _total keeps its default of 0, so AGUI is written as
                        ' 0 rather than keeping an earlier value.
                        If columnas.Length > 0 Then
                            ' Annual bonus days are prorated over 365 and applied to the days in
                            ' the period (DNOM + SEPD + DPEND plus the extra day) at the daily
                            ' wage. Example: 15 days, 15 worked days plus 1 extra, daily wage 300
                            ' gives 15/365*16*300 = 197.26. The / operator divides in floating
                            ' point, so the fraction is not truncated.
                            _total = CInt(columnas(0).Item("dias_aguinaldo")) / 365 * (mCONCEPTOS.Item("DNOM").Total + (mCONCEPTOS.Item("SEPD").Total) + (mCONCEPTOS.Item("DPEND").Total) + _dia_extra) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("AGUI").Total = _total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " + ex.Message)
        End Try
    End Function



    'Provision vacaciones
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim _mes_ As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)


                        Dim _dias_mes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim _dia_extra As Integer = 0

                        If _dias_mes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                            _dia_extra = 1
                        End If

                        ' Uses the same seniority and lookup rules as the aguinaldo provision.
                        ' Only the column read from the matched row differs.
                        Dim _antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        Dim columnas() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & _antiguedad & "'")

                        Dim _total As Double
                        If columnas.Length > 0 Then
                            ' Example: 12 vacation days, 15 worked days, no extra day, daily wage
                            ' 200 gives 12/365*15*200 = 98.63. If no row is found, PVAC is written
                            ' as 0.
                            _total = CInt(columnas(0).Item("dias_vacaciones")) / 365 * (mCONCEPTOS.Item("DNOM").Total + (mCONCEPTOS.Item("SEPD").Total) + (mCONCEPTOS.Item("DPEND").Total) + _dia_extra) * mTRABAJADOR.SueldoDiario
                        End If
                        mCONCEPTOS.Item("PVAC").Total = _total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " + ex.Message)
        End Try
    End Function



    'Provision prima vacaciones
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim _mes_ As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

                Dim _antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim columnas() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & _antiguedad & "'")

                Dim _total As Double
                If columnas.Length > 0 Then
                    ' Unlike the two provisions above, this premium adds no extra 31st day. It
                    ' uses only DNOM + SEPD + DPEND.
                    Dim _dias_va As Integer = CInt(columnas(0).Item("dias_vacaciones"))
                    Dim _porcentaje As Double = CDbl(columnas(0).Item("porcentaje_prima"))
                    ' The vacation provision is scaled by the premium percentage. Example: 12
                    ' days, 15 worked days, daily wage 200 and 25% gives 98.63 * 0.25 = 24.66.
                    _total = (_dias_va / 365 * (.Item("DNOM").Total + (.Item("SEPD").Total) + (.Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario) * (_porcentaje / 100)
                End If
                .Item("PROPV").Total = _total

            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + ex.Message)
        End Try
    End Function



    'Provision SAR
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim _total As Double
                        Dim _mes_ As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 1, 0)

                        Dim _dias_mes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim _dia_extra As Integer = 0

                        If _dias_mes = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                            _dia_extra = 1
                        End If

                        ' DAUS must already hold the absence days, which
                        ' c_NO_CALCULADO_INCAPACITADO copies from the worker. CInt rounds a
                        ' fractional total to the nearest integer.
                        Dim _faltas As Integer = CInt(mCONCEPTOS("DAUS").Total)

                        ' Contribution is 2% of the integrated wage over the period days, plus 1
                        ' for "S" categories, plus the extra day, minus absences. Example:
                        ' integrated wage 350, 15 days, "S" category and 2 absences gives
                        ' 350*(15+1+0-2)*0.02 = 98.
                        _total = (mTRABAJADOR.SueldoIntegrado * (.Dias + _mes_ + _dia_extra - _faltas) * 0.02)

                        mCONCEPTOS.Item("SAR").Total = _total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " + ex.Message)
        End Try
    End Function


    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A fixed 210 is set only for active "SAB" workers of company "003", branch
                    ' "043". For everyone else AYDE is not touched, so it keeps whatever total it
                    ' had.
                    If .Activo AndAlso mTRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso (.ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043") Then

                        mCONCEPTOS.Item("AYDE").Total = 210
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " + ex.Message)
        End Try
    End Function


    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            ' Both accumulators are reset first so a repeated run does not add onto the previous
            ' sum.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' PERC sums only perceptions flagged Totaliza.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If

                ' NOGR sums perceptions of class "AJUSTE" whether or not they are flagged
                ' Totaliza.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " + ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            ' Reset before summing so recalculating does not double the total. Only deductions
            ' flagged Totaliza are added.
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function


    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Net pay depends on PERC and DEDU having been computed first in the same run.
                Dim _neto As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' All three payment concepts are cleared before one of them receives the net. A
                ' TipoPago other than TARJETA, CHEQUE or EFECTIVO therefore leaves all three at 0.
                ' The comparison ignores case and surrounding spaces.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = _neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = _neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = _neto
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function


    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim _neto As Double = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                        ' The overdraft record is created, and SGIRO set, only when there are
                        ' deductions. With DEDU at 0, SGIRO keeps its previous total.
                        If mCONCEPTOS("DEDU").Total <> 0 Then
                            CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim(), mPERIODO.SecuenciaActual, _neto, mPERIODO.Clave.Trim)
                            ' SGIRO holds the shortfall as a positive amount. For example, PERC
                            ' 1000 and DEDU 1200 give a net of -200 and SGIRO 200. A non-negative
                            ' net sets it to 0.
                            If _neto < 0 Then
                                Dim _total As Double = _neto * (-1)
                                mCONCEPTOS.Item("SGIRO").Total = _total
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0
                            End If
                        End If

                        mCONCEPTOS.Item("CHEQ").Total = 0
                        mCONCEPTOS.Item("TOTA").Total = 0
                        mCONCEPTOS.Item("TARJ").Total = 0

                        ' The payment concept receives the net as computed, so a negative net is
                        ' written as is.
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                            mCONCEPTOS.Item("TARJ").Total = _neto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = _neto
                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = _neto
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function

#Region "M O N E D A    E X T R A N J E R A "
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card and cheque workers get CHEQ1. Cash workers are left unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' CHEQ1 is total perceptions minus concepts 51, 59, 65 and REDO. It does not
                    ' subtract DEDU.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    ' Cash pay is PERC minus DEDU, so both must be computed before this runs.
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function


#End Region


    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mTotal As Double

        Try
            mTotal = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' Adds the exempt part of every perception with a nonzero total. Concept "49" is
                ' also included whatever its type or total.
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    mTotal += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = mTotal
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With a zero factor, EXDED and EXNDE are not written and keep their previous
                ' totals.
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFactor As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio / 100
                    ' The factor is a percentage that splits EXEN into deductible and
                    ' non-deductible parts. For example, EXEN 1000 at 53 gives EXDED 530 and EXNDE
                    ' 470.
                    Dim _EXDED As Double = .Item("EXEN").Total * mFactor
                    Dim _EXNDE As Double = .Item("EXEN").Total - _EXDED
                    .Item("EXDED").Total = _EXDED
                    .Item("EXNDE").Total = _EXNDE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function


    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' After GENERA_PERCEPCION_GRAVADA_ runs, the RPGR1 total is subtracted from PGR1.
            mCONCEPTOS("PGR1").Total -= mCONCEPTOS("RPGR1").Total
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mConceptoCal As String
        Try
            ' All three bases are reset so that a repeated run does not accumulate.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The trailing comma, together with the leading comma added to the parameter list,
                ' makes the search match whole keys, so "5" does not match "50". Spaces are
                ' stripped from the list first.
                mConceptoCal = mCONCEPTO.Clave.Trim + ","
                ' The InStr position is combined by bitwise And with the three conditions. True is
                ' -1, so the position survives only when all three hold, and any False yields 0.
                If (InStr("," + Replace(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Conceptos2pSn, " ", ""), "," + mConceptoCal) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And (mCONCEPTO.Totaliza = True)) <> 0 Then
                    ' The tax accumulates at the configured rate while B2%N keeps the untaxed
                    ' base. For example, a total of 5000 at a rate of 0.02 adds 100 to 2%SN and
                    ' 5000 to B2%N.
                    mCONCEPTOS("2%SN").Total += (mCONCEPTO.Total * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += (mCONCEPTO.Total)
                End If

                'CALCULO DEL IETU
                If InStr("," + Replace(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosIETU, " ", "") + ",", "," + mCONCEPTO.Clave.Trim + ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += (mCONCEPTO.Total)
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function

    'Conceptos
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Loads incapacity and absence days, which later formulas such as SAR read. Cheque or
            ' card workers get CHEQ and TARJ cleared, everyone else TOTA.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
                mCONCEPTOS("TARJ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim _dias_ As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim _50 As Double = mCONCEPTOS("50").Total


                ' Nothing is computed unless at least one 01A capture field is nonzero.
                If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then
                    Dim _01a_total As Double
                    ' The first nonzero capture wins. Cap1 is converted with the global exchange
                    ' rate, while Cap2 and Cap3 are taken as they are. Half of the result is kept
                    ' for concept 61. Example: Cap1 100 at a rate of 20 gives 2000, half 1000.
                    If mCONCEPTOS("01A").Cap1 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCambio
                        _01a_total = mCONCEPTOS("01A").Total / 2
                    ElseIf mCONCEPTOS("01A").Cap2 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap2
                        _01a_total = mCONCEPTOS("01A").Total / 2
                    ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                        _01a_total = mCONCEPTOS("01A").Total / 2
                    End If

                    ' A captured 61 value takes precedence. Otherwise 61 becomes half of 01A minus
                    ' 65A, for example 1000 - 150 = 850. That value is stored in Cap1, marked
                    ' captured and recorded as an incidence, so later runs take the Cap1 branch
                    ' instead of recomputing.
                    If mCONCEPTOS("61").Cap1 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                    ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                    ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                    Else
                        mCONCEPTOS("61").Total = _01a_total - mCONCEPTOS("65A").Total
                        mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                        mCONCEPTOS("61").Capturado = True
                        mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    If mCONCEPTOS("50").Cap1 <> 0 Then
                        ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                    ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                    Else
                        ' With no capture, 50 is 61 minus CHEQ, so CHEQ must already be current.
                        ' For example, 850 - 600 = 250. The result is persisted through Cap1, so
                        ' later runs reuse it even if CHEQ changes.
                        mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total - mCONCEPTOS("CHEQ").Total
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
        End Try
    End Function


End Class
