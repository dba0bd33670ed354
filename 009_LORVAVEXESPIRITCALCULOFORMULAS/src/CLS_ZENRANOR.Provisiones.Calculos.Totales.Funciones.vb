' Computes one worker's payroll provisions and period totals by reading and overwriting concept
' totals in a shared concept collection keyed by concept code. The bonus, vacation and
' vacation-premium provisions look up the day entitlement for the worker's type and seniority in
' the integration table and scale it by days worked and daily salary. The summing routines then
' total perceptions, deductions, exempt and taxed amounts, and the net-pay routines read those
' totals to fill the card/cheque or cash concept. Order matters: PERC and DEDU must be summed
' before the net-pay routines read them, and EXEN before c_EXEN_DEDUCIBLE_. Each routine catches
' any exception and shows it in a message box without rethrowing, so totals already written stay
' and the caller carries on.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO

    '        PROV    AGUI
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        ' The provision is the yearly bonus days pro-rated to the days paid in this period (DNOM
        ' plus DPEND), times the daily salary.
        Try
            With mCONCEPTOS
                ' Seniority is the number of completed years up to the period end, plus 1,
                ' so the first year is 1. A worker hired in December whose period ends the
                ' next January gets a seniority of 1.
                Dim lintAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The worker type is trimmed and its single quotes doubled so the DataTable filter
                ' expression stays valid; seniority is compared as a quoted string against the
                ' antiguedad column.
                Dim lrowAguinaldo() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lintAntiguedad & "'")
                Dim ldblAguinaldo As Double
                ' With no row for this type and seniority the amount stays at its default of 0,
                ' and AGUI is still overwritten with that 0 below.
                If lrowAguinaldo.Length > 0 Then
                    ' The / operator gives floating division, so small day counts are not
                    ' truncated; e.g. 15 bonus days, DNOM 15, DPEND 0 and a daily salary of 300
                    ' give 15/365*15*300 = 184.93.
                    ldblAguinaldo = ((CInt(lrowAguinaldo(0).Item("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                End If
                ' Written unconditionally, so a failed lookup clears any earlier AGUI value rather
                ' than keeping it.
                .Item("AGUI").Total = ldblAguinaldo
            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & caughtException.Message)
        End Try
    End Function

    '        POVAVACACIONES     PVAC
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same seniority and table lookup as the bonus provision, but reading the
                ' vacation-days column instead.
                Dim lintAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim lrowVacac() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lintAntiguedad & "'")
                Dim ldblVacac As Double
                If lrowVacac.Length > 0 Then
                    ' For example 6 vacation days, 15 days paid and a daily salary of 200 give
                    ' 6/365*15*200 = 49.32.
                    ldblVacac = ((CInt(lrowVacac(0).Item("dias_vacaciones")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total)) * mTRABAJADOR.SueldoDiario
                End If
                ' As with AGUI, PVAC becomes 0 when no table row matches.
                .Item("PVAC").Total = ldblVacac
            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & caughtException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds on the vacation provision formula and then applies the premium percentage from the
    ''' same table row.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lintAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim lrowVacac() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lintAntiguedad & "'")
                Dim ldblVacac As Double, lintvacden As Integer, ldblporcentaje As Double
                If lrowVacac.Length > 0 Then
                    ' Both values come from the same matched row, so days and percentage always
                    ' belong to one seniority level.
                    lintvacden = lrowVacac(0).Item("dias_vacaciones")
                    ldblporcentaje = lrowVacac(0).Item("porcentaje_prima")
                    ' Continuing the vacation example, a 25 percent premium turns 49.32 into 49.32
                    ' * 0.25 = 12.33.
                    ldblVacac = ((lintvacden / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (ldblporcentaje / 100)
                End If
                .Item("PROPV").Total = ldblVacac
            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & caughtException.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ldblSAR As Double, lintdiasausen As Integer, lintdiasazid As Double
                ' Absence days come from the DAUS concept, which c_NO_CALCULADO_INCAPACITADO fills
                ' from the worker record.
                lintdiasausen = .Item("DAUS").Total
                ' Days paid are the period's days minus absences; more absences than period days
                ' would make this count, and the result, negative.
                lintdiasazid = mPERIODO.Dias - lintdiasausen
                ' For example an integrated salary of 400, a 15-day period and 2 absences give 400
                ' * 13 * 0.02 = 104.
                ldblSAR = mTRABAJADOR.SueldoIntegrado * lintdiasazid * 0.02
                .Item("SAR").Total = ldblSAR
            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & caughtException.Message)
        End Try
    End Function


    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Applies only to active workers of type SAB in company 003 or 005 at branch
                    ' 043; the inner parentheses group the two companies before the branch test.
                    If (.Activo = True) AndAlso .TipoTrabajador.Trim = "SAB" AndAlso ((.ClaveCompania.Trim = "003" Or .ClaveCompania.Trim = "005") And .ClaveSucursal.Trim = "043") Then
                        ' A fixed amount; when the condition fails AYDE is left as it was, not
                        ' reset to 0.
                        mCONCEPTOS.Item("AYDE").Total = 210
                    End If
                End With
            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & caughtException.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim unConcepto As CLS_CONCEPTO
            ' Reset first so calling the routine again on the same collection does not add onto an
            ' earlier sum.
            mCONCEPTOS("PERC").Total = 0
            For Each unConcepto In mCONCEPTOS
                ' Only perceptions (type P) flagged to be totalled count; VB's And evaluates both
                ' sides, so TipoConcepto and Totaliza are both read for every concept.
                If unConcepto.TipoConcepto.Trim = "P" And unConcepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += unConcepto.Total
                End If
            Next
        Catch caughtException As System.Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & caughtException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suma deducciones
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim unConcepto As CLS_CONCEPTO
            ' Same pattern as PERC, for deductions (type D) flagged to be totalled.
            mCONCEPTOS("DEDU").Total = 0
            For Each unConcepto In mCONCEPTOS
                If unConcepto.TipoConcepto.Trim = "D" And unConcepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += unConcepto.Total
                End If
            Next
        Catch caughtException As System.Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & caughtException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula nomina electronica
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ldblNomina As Double
                ' Net pay depends on PERC and DEDU, so c_PERC_PERCEPCIONES_ and
                ' c_DEDU_DEDUCCIONES_ must run first; e.g. 5000 - 1200 = 3800.
                ldblNomina = .Item("PERC").Total - .Item("DEDU").Total
                ' Pay type is compared trimmed and upper-cased; card or cheque puts net pay in
                ' CHEQ and zeroes TOTA, cash does the reverse, and any other pay type leaves both
                ' untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = ldblNomina
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = ldblNomina
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & caughtException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula nomina electronica y registra el sobregiro
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ldblNomina As Double
                ldblNomina = .Item("PERC").Total - .Item("DEDU").Total
                ' The overdraft is recorded only when there are deductions, and CreaSobreGiro
                ' receives the net amount whether it is positive or negative.
                If .Item("DEDU").Total <> 0 Then
                    Call CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, ldblNomina, mPERIODO.Clave.Trim)
                    ' SGIRO holds the overdraft as a positive amount; e.g. PERC 1000 and DEDU 1300
                    ' give a net of -300 and SGIRO 300, while the CHEQ or TOTA concept below still
                    ' receives -300.
                    If ldblNomina < 0 Then
                        Dim lSGiro As Double = ldblNomina * (-1)
                        .Item("SGIRO").Total = lSGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                ' Same split by pay type as c_CHEQ_NOMINA_ELECTRONICA_.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = ldblNomina
                    .Item("TOTA").Total = 0
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = ldblNomina
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & caughtException.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            ' For any pay type other than card or cheque, CHEQ1 is left unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Subtracts only concepts 51, 59, 65 and REDO rather than the DEDU total; e.g.
                    ' PERC 5000 with 300, 100, 0 and 0.5 gives 4599.5.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch caughtException As System.Exception
            MessageBox.Show("c_CHEQ1_ : " & caughtException.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)

        Try
            ' Only cash pay sets TOTA here, and unlike c_CHEQ_NOMINA_ELECTRONICA_ this routine
            ' leaves CHEQ untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch caughtException As System.Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & caughtException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula el total de conceptos exentos
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim unConcepto As CLS_CONCEPTO
            Dim ldblExento As Double
            ' Starts from 0 and overwrites EXEN after the loop, so repeated calls give the same
            ' result.
            ldblExento = 0
            For Each unConcepto In mCONCEPTOS
                ' Every concept's exempt part is summed, whatever its type or Totaliza flag;
                ' fnAplicaSaldoSyDeducciones zeroes Exento on deductions, so after it runs they
                ' add nothing here.
                ldblExento += unConcepto.Exento
            Next
            mCONCEPTOS("EXEN").Total = ldblExento
        Catch caughtException As System.Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & caughtException.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With a factor of 0, EXDED and EXNDE keep whatever values they already had.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Porcentaje As Double = gPARAMS02.FactorSubcidio / 100
                    ' The factor is a percentage of EXEN; e.g. EXEN 1000 with a factor of 53 puts
                    ' 530 in EXDED and the remaining 470 in EXNDE.
                    Dim lMontoNoD As Double = .Item("EXEN").Total * Porcentaje
                    Dim lMontoD As Double = .Item("EXEN").Total - lMontoNoD
                    .Item("EXDED").Total = lMontoNoD
                    .Item("EXNDE").Total = lMontoD
                End If
            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & caughtException.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim unConcepto As CLS_CONCEPTO
            Dim ldblGravado As Double, ldblGravado2 As Double, ldblGravado3 As Double
            ldblGravado = 0
            ldblGravado2 = 0
            ldblGravado3 = 0

            ' Taxed amounts are bucketed by rule number: 80 goes to PGR1, 86 to PGR2 and 79 to
            ' PGR3; concepts with any other rule are ignored.
            For Each unConcepto In mCONCEPTOS
                Dim mintReglamento As Integer
                mintReglamento = unConcepto.Reglamento
                Select Case mintReglamento
                    Case 80
                        ldblGravado += unConcepto.Gravado
                    Case 86
                        ldblGravado2 += unConcepto.Gravado
                    Case 79
                        ldblGravado3 += unConcepto.Gravado
                End Select
            Next
            ' The three buckets are overwritten here, unlike fnREGLAMENTO_IMPUESTOS, which adds to
            ' them one concept at a time.
            mCONCEPTOS("PGR1").Total = ldblGravado
            mCONCEPTOS("PGR2").Total = ldblGravado2
            mCONCEPTOS("PGR3").Total = ldblGravado3
        Catch caughtException As System.Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & caughtException.Message)
        End Try
    End Function

    '(B) 2% SOBRE NOMINA
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim unConcepto As CLS_CONCEPTO
            Dim unaCadena As String
            ' All three accumulators are reset so the loop below builds them from scratch on every
            ' call.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each unConcepto In mCONCEPTOS
                ' With the comma appended, a key must be followed by a comma in Conceptos2pSn
                ' to match, so the last key in that list needs a trailing comma too. This also
                ' keeps key "5" from matching at the start of "50,". The leading comma keeps
                ' a key from matching the end of a longer one.
                unaCadena = unConcepto.Clave.Trim & ","
                ' InStr returns a position and And mixes it with Booleans bitwise: True is -1, so
                ' a position of 3 And -1 stays 3, while any False gives 0; the test passes only
                ' when the key is listed and the concept is a non-zero perception flagged to be
                ' totalled.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & unaCadena) And (unConcepto.TipoConcepto.Trim = "P") And (unConcepto.Total <> 0) And unConcepto.Totaliza) <> 0 Then
                    ' The tax accrues as each matching total times the rate parameter, and B2%N
                    ' keeps the untaxed base; e.g. a total of 2000 at a rate of 0.02 adds 40 and
                    ' 2000.
                    mCONCEPTOS("2%SN").Total += unConcepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += unConcepto.Total
                End If

                ' This matches the key only as a whole comma-separated entry of
                ' ConceptosIETU, so a short key cannot match part of a longer one.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & unConcepto.Clave.Trim & ",") <> 0 Then
                    ' BIETU takes every listed concept regardless of type, Totaliza flag or zero
                    ' total.
                    mCONCEPTOS("BIETU").Total += unConcepto.Total
                End If

            Next
        Catch caughtException As System.Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & caughtException.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Copies the worker's incapacity, vacation and absence days into their concepts so
                ' later routines such as c_SAR_PROVISION_SAR_ can read them.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Card or cheque zeroes CHEQ; any other pay type, not only cash, zeroes TOTA.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If

            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & caughtException.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    Dim TotalDias As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim ldblDsmMesActual As Double = .Item("50").Total

                    ' Runs only when at least one capture on concept 01A is non-zero; otherwise
                    ' neither 01A nor 50 is touched.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        Dim lDblMovs As Double
                        ' Cap1 is converted with the exchange rate, e.g. 100 at 17.5 gives 1750;
                        ' otherwise Cap3 is taken as is; when only Cap2 is set, 01A.Total is left
                        ' unchanged.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            lDblMovs = .Item("01A").Total / 2 '0,5 de cada moneda
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            lDblMovs = .Item("01A").Total / 2 '0,5 de cada moneda
                        End If

                        ' Cap1 itself is overwritten with Cap1 minus CHEQ, e.g. 2000 - 1500 = 500,
                        ' so running this again on the same collection subtracts CHEQ once more.
                        If .Item("50").Cap1 <> 0 Then
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ' Cap2 and Cap3 are copied into the total without being changed or marked
                        ' as captured.
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' With no capture on 50, CHEQ becomes the captured value, and it is
                            ' marked and registered as in the Cap1 case.
                            .Item("50").Cap1 = .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                    End If
                End With
            End With
        Catch caughtException As System.Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & caughtException.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConcepto As CLS_CONCEPTO
            For Each mConcepto In mCONCEPTOS
                ' The key is searched as a plain substring of ConceptosIETU, without the comma
                ' delimiters used in c_DOS_POR_CIENTO_SN_.
                If InStr(gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim) <> 0 Then
                End If
            Next
        Catch caughtException As System.Exception
            MessageBox.Show("c_IETU() : " & caughtException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totaliza Reglamento (tipo de impuesto)
    ''' </summary>
    ''' <param name="mCONCEPTO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds the taxed part, Total minus Exento, to the bucket for rule 80, 86 or 79; e.g.
            ' Total 1000 and Exento 300 add 700 to PGR1. Because it accumulates, the caller must
            ' reset the buckets first.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch caughtException As System.Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & caughtException.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As LORVAVEX.ESPIRIT.CALCULO.CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As LORVAVEX.ESPIRIT.CALCULO.CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As LORVAVEX.ESPIRIT.CALCULO.CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As LORVAVEX.ESPIRIT.CALCULO.CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal AplicaSaldos As Boolean, _
                                        ByVal Operacion As String)
        Try
            'Ve si es deduccion
            Dim unConcepto As CLS_CONCEPTO
            ' Only deductions are handled; the type test ignores case and surrounding spaces.
            For Each unConcepto In mCONCEPTOS
                If unConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured deduction takes the first non-zero of Cap1, Cap2 and Cap3, or 0
                    ' when all three are zero.
                    If unConcepto.Capturado Then
                        If unConcepto.Cap1 <> 0 Then
                            unConcepto.Total = unConcepto.Cap1
                        ElseIf unConcepto.Cap2 <> 0 Then
                            unConcepto.Total = unConcepto.Cap2
                        ElseIf (unConcepto.Cap3 <> 0) Then
                            unConcepto.Total = unConcepto.Cap3
                        Else
                            unConcepto.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If unConcepto.IsManejaSaldo Then
                            Call fnCALCULaSALDoCONCEPTo(unConcepto, mSALDOS, Operacion)
                        End If
                    End If
                    ' Every deduction has its exempt and taxed parts cleared, so deductions add
                    ' nothing to EXEN, PGR1, PGR2 or PGR3 when those are computed afterwards.
                    unConcepto.Exento = 0
                    unConcepto.Gravado = 0
                End If
            Next
        Catch caughtException As System.Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & caughtException.Message)
        End Try
    End Sub

End Class
