' Payroll formulas that compute one worker's period totals and write them into the shared concept
' collection, where each concept is keyed by a code such as "DNOM", "PERC" or "SGIRO". Functions
' read totals that earlier formulas left in the same collection, so order matters:
' c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run before c_CHEQ_NOMINA_ELECTRONICA2_, which
' nets them. Provisions look up vacation days and premium percentage in dbTIPOSINTEGRACION by
' worker type and seniority year. Errors are shown in a message box and swallowed, except in
' c_CHEQ_NOMINA_ELECTRONICA2_, which rethrows.
Imports System
Imports System.Math
Imports System.Data
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.MDI_PRINCIPAL

Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO


    ''' <summary>
    ''' Vacation provision: yearly vacation days spread over 365 and applied to the days paid this
    ''' period (DNOM + SEPD + DPEND, plus any extra day) at the daily wage. Example: 12 days, 15
    ''' paid days, daily wage 300 gives 12 / 365 * 15 * 300 = 147.95. When no table row matches, mPV
    ''' stays 0 and PVAC is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_c As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mPV As Double
            Dim mXAÑO As Int32
            Dim mMESES_VACAS As DataRow()
            'Tab BD_TIPOS_INTEGRACION y CONCEPTOS_BASE VA EN LA QUERY DE ACTUALIZAR     
            '      -Vacaciones (DVAC)
            Dim col As Int32 = IIf(Mid(mPERIODO_.Categoria, 1, 1) = "S", 1, 0)
            ' Day count of the month the period starts in, used only to detect a 31-day month.
            Dim dias_mes As Int32 = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO_.FechaInicial), DateAndTime.Month(mPERIODO_.FechaInicial))
            Dim dias_confianza As Int32 = 0
            ' One extra paid day applies only when all five tests hold. VB "And" does not
            ' short-circuit, so TipoTrabajador is trimmed even when the month has fewer days.
            If dias_mes = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin And Mid(mTRABAJADOR_c.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                dias_confianza = 1
            End If

            ' The seniority year counts completed years, so someone hired in December stays in
            ' seniority year 1 until the first anniversary.
            mXAÑO = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO_.FechaFinal) + 1
            ' Only the first matching row is used; antiguedad is compared as text against the
            ' seniority year.
            mMESES_VACAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mXAÑO & "'")
            If mMESES_VACAS.Length > 0 Then
                ' VB "/" is floating division, so 12 / 365 keeps its fraction instead of
                ' truncating to 0.
                mPV = CInt(mMESES_VACAS(0).Item("dias_vacaciones")) / 365 * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total + dias_confianza) * mTRABAJADOR.SueldoDiario
            End If

            '-Provisión de Vacaciones (PVAC)
            mCONCEPTOS_("PVAC").Total = mPV
        Catch mEX As Exception
            ' A failure before the assignment leaves PVAC with whatever total it already had.
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & mEX.Message)
        End Try

    End Function
    ''' <summary>
    ''' Retirement provision: 2% of the integrated wage for each period day actually worked.
    ''' Example: integrated wage 400, 15 days, 1 extra day, 2 absence days gives 400 * (16 - 2) *
    ''' 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_c As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO

            Dim mSAR As Double

            Dim dias_mes As Int32 = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO_.FechaInicial), DateAndTime.Month(mPERIODO_.FechaInicial))
            Dim dias_confianza As Int32 = 0
            ' Same extra-day rule as the vacation provision, so both provisions count the 31st day
            ' alike.
            If dias_mes = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin And Mid(mTRABAJADOR_c.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                dias_confianza = 1
            End If

            ' CInt rounds the absence total to whole days with banker's rounding, so 2.5 becomes
            ' 2.
            Dim mDAUS As Int32 = CInt(mCONCEPTOS_("DAUS").Total)

            mSAR = mTRABAJADOR.SueldoIntegrado * ((mPERIODO_.Dias + dias_confianza) - mDAUS) * 0.02

            mCONCEPTOS_("SAR").Total = mSAR
        Catch mEX As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & mEX.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation premium provision: the vacation provision formula without the extra day, scaled by
    ''' the table's premium percentage. Example: 12 days, 25%, 15 paid days, daily wage 300 gives
    ''' 147.95 * 0.25 = 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Tab BD_TIPOS_INTEGRACION y CONCEPTOS_BASE VA EN LA QUERY DE ACTUALIZAR 
            Dim mDVAC As Int32
            Dim mXAÑO As Int32
            Dim mMESES_VACAS As DataRow()
            '      -Vacaciones (DVAC)
            Dim mPV As Double
            Dim mPP As Double
            Dim col As Int32 = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            ' Seniority year is computed the same way as in the vacation provision, so both look
            ' up the same table row.
            mXAÑO = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            mMESES_VACAS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & mXAÑO & "'")
            If mMESES_VACAS.Length > 0 Then
                mDVAC = mMESES_VACAS(0).Item("dias_vacaciones")
                ' The percentage is stored as a whole number and divided by 100 below.
                mPP = mMESES_VACAS(0).Item("porcentaje_prima")
                mPV = mDVAC / 365 * (mCONCEPTOS_("DNOM").Total + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPP / 100)
            End If
            mCONCEPTOS_("PROPV").Total = mPV
        Catch mEX As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds three accumulators from scratch on every call, so a rerun does not double them: the
    ''' payroll-tax base (B2%N), the tax on it (2%SN) and the IETU base (BIETU).
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCLAVES As String
        Try
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' The key must be a whole entry of the list (spaces stripped), followed by a
                ' comma.
                mCLAVES = mCONCEPTO.Clave.Trim() + ","
                ' InStr returns a position and VB converts True to -1, so the bitwise And chain
                ' stays nonzero only when the key is found and the concept is a nonzero,
                ' totalizing perception.
                If ((InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & mCLAVES) And (mCONCEPTO.TipoConcepto.Trim() = "P")) And (mCONCEPTO.Total <> 0) And (mCONCEPTO.Totaliza)) Then
                    ' The rate parameter is applied as a direct multiplier. Example: rate 0.02 and
                    ' qualifying totals 1000 and 500 leave B2%N = 1500 and 2%SN = 30.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' Commas are added on both sides of the list and of the key, so "SUEL, VAC"
                ' becomes ",SUEL,VAC," and ",VAC," matches the last entry. Partial keys do not
                ' match. No type or Totaliza test applies here.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim() & ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next

        Catch mEX As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & mEX.Message)
        End Try

    End Function
    ''' <summary>
    ''' PERC sums perceptions flagged to totalize; NOGR sums perceptions of class AJUSTE whether or
    ''' not they totalize.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Resetting first makes the sums reflect only the current concept totals when the
            ' formula is rerun.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            '------------------------------------------------------------------------
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.ClaseCon.Trim() = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next

        Catch mEX As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & mEX.Message)
        End Try

    End Function
    ''' <summary>
    ''' DEDU sums deductions flagged to totalize, reset first for the same reason as PERC.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            '------------------------------------------------------------------------
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim() = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next

        Catch mEX As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & mEX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU. Any shortfall is recorded as SGIRO, and the net amount is routed
    ''' to the concept matching the worker's payment type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SGIRO
        Try
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_c As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_ As CLS_PERIODO = mPERIODO
            Dim mSOBRE_GIRO As Double
            Dim mSOBRE_GIRO_ As Double
            '------------------------------------------------------------------------------
            mSOBRE_GIRO = mCONCEPTOS_("PERC").Total - mCONCEPTOS_("DEDU").Total
            ' SGIRO is recomputed only when there are deductions; otherwise it keeps its existing
            ' total.
            If mCONCEPTOS_("DEDU").Total <> 0 Then
                CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR_c.Clave.Trim(), mPERIODO_.SecuenciaActual, mSOBRE_GIRO, mPERIODO_.Clave.Trim())
                ' Example: PERC 5000 and DEDU 5600 give a net of -600, so SGIRO becomes 600. A
                ' positive net sets SGIRO to 0.
                If mSOBRE_GIRO < 0 Then
                    mSOBRE_GIRO_ = mSOBRE_GIRO * -1
                    mCONCEPTOS_("SGIRO").Total = mSOBRE_GIRO_
                Else
                    mCONCEPTOS_("SGIRO").Total = 0
                End If
            End If
            ' A captured SGIRO overrides the computed value with its first captured amount.
            If mCONCEPTOS_("SGIRO").Capturado Then
                mCONCEPTOS_("SGIRO").Total = mCONCEPTOS_("SGIRO").Cap1
            End If
            'Inicia CHEQUE O EFECTIVO
            '---------------------------
            mCONCEPTOS_("CHEQ").Total = 0
            mCONCEPTOS_("TOTA").Total = 0
            mCONCEPTOS_("TARJ").Total = 0
            '--------------------------
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                mCONCEPTOS_("TARJ").Total = mSOBRE_GIRO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS_("CHEQ").Total = mSOBRE_GIRO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mCONCEPTOS_("TOTA").Total = mSOBRE_GIRO
            End If
        Catch mEX As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & mEX.Message)
            ' Rethrowing lets the caller stop after the message, unlike the other formulas here.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Clears the three payment concepts so no payment amount remains for this worker and period.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0
        Catch mEX As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & mEX.Message)
        End Try

    End Function
    ''' <summary>
    ''' Adds the taxable part (Total - Exento) of one concept to PGR1, PGR2 or PGR3 by its
    ''' Reglamento code; other codes add nothing. It never resets the targets, so they build up
    ''' across calls.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento

                Case 80

                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento

                Case 86

                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento

                    '******************************************************************************************************
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento

            End Select
        Catch mEX As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & mEX.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fills perceptions that still have a zero total from captured amounts and marks them fully
    ''' taxable or not. Concepts that already have a nonzero total are left untouched.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            For Each mCONCEPTO In mCONCEPTOS

                If mCONCEPTO.TipoConcepto.Trim().ToUpper() = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        ' The first nonzero capture wins. Example: Cap1 0, Cap2 250, Cap3 100
                        ' gives 250.
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    ' Gravado equals the total only for the exact, untrimmed class "NORMAL";
                    ' otherwise it is 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next

        Catch mEX As Exception
            MessageBox.Show("fnAplicaPercepciones : " & mEX.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Sets every deduction's total: captured amounts override any existing total. Without a
    ''' capture, balance-managed concepts are computed from mSALDOS only when AplicaSaldos is set.
    ''' Deductions always end with Exento and Gravado at 0.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS

                If mCONCEPTO.TipoConcepto.Trim().ToUpper() = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            ' A captured deduction whose three captures are all 0 is forced to 0
                            ' rather than keeping its prior total.
                            mCONCEPTO.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then
                            Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next

        Catch mEX As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & mEX.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso relative to the machine clock
    ''' (DateTime.Now), not to any period date. Example: hired 15/3, run in June gives this year's
    ''' 15/3; run in January gives last year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim mFechaR As DateTime
        Dim mFechaActual As DateTime
        Dim mCADENA As String
        Dim MES As Integer = FechaIngreso.Month
        Dim DIA As Integer = FechaIngreso.Day
        ' A 29 February hire date falls back to 28 February in years that are not leap years.
        If MES = 2 And DIA = 29 Then
            If DateTime.IsLeapYear(DateTime.Now.Year) = False Then
                mCADENA = CStr(DIA - 1) & "/" & MES & "/" & DateTime.Now.Year.ToString()
            Else
                mCADENA = CStr(DIA) & "/" & MES & "/" & DateTime.Now.Year.ToString()
            End If
        Else
            mCADENA = CStr(DIA) & "/" & MES & "/" & DateTime.Now.Year.ToString()
        End If
        ' The "D/M/YYYY" text is parsed with the current culture, so the culture must read the day
        ' first.
        mFechaActual = Convert.ToDateTime(mCADENA)
        ' This year's date is kept only when the day difference to now is positive; otherwise the
        ' previous year's anniversary is built the same way.
        If DateAndTime.DateDiff(DateInterval.Day, mFechaActual, DateTime.Now) > 0 Then
            mFechaR = mFechaActual
        Else
            If MES = 2 And DIA = 29 Then
                If DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                    mCADENA = CStr(DIA - 1) & "/" & MES & "/" & CStr(DateTime.Now.Year - 1)
                Else
                    mCADENA = CStr(DIA) & "/" & MES & "/" & CStr(DateTime.Now.Year - 1)
                End If
            Else
                mCADENA = CStr(DIA) & "/" & MES & "/" & CStr(DateTime.Now.Year - 1)
            End If
            mFechaR = Convert.ToDateTime(mCADENA)
        End If
        Return mFechaR
    End Function


End Class
