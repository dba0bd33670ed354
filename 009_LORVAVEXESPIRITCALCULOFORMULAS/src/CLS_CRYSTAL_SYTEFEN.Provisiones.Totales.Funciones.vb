' Computes payroll provisions and running totals on a concepts collection indexed by concept key,
' using the worker, the period, the global gPARAMS02 parameters and the dbTIPOSINTEGRACION table.
' The provision methods read day counts (DNOM, SEPD, DPEND, DAUS) and the worker's daily or
' integrated wage, then write PVAC, PROPV and SAR. The totalizer methods walk every concept in the
' collection and rebuild PERC, DEDU, NOGR, 2%SN, B2%N and BIETU from each concept's type and
' flags. The net-pay method reads PERC and DEDU, so both totals must be computed before it runs.
' All methods except fnUltimoAniversario catch their exceptions and show a message box instead of
' rethrowing, which can leave the collection partly updated.
Option Strict Off
Option Explicit On

Imports System.Data
Imports ConsoftCore.v5
Imports ConsoftLogic.v5
Imports Procnasa.v5.Formulas
Imports LORVAVEX.ESPIRIT.DLL_NomINVERT_FORMULARIO

Partial Public Class CLS_CRYSTAL_SYTEFEN
    Implements I_FORMULARIO

    'NOMINA
    ' ------------------------------------------------------------------------------------
    ' ------------------------------------------------------------------------------------
    ' PRIMA DE VACACIONES Y VACACIONES
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mPERIODOc As CLS_PERIODO

            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR

            mPERIODOc = mPERIODO

            Dim nESSUELDO As Integer
            nESSUELDO = IIf(Mid(mPERIODOc.Categoria, 1, 1) = "S", 1, 0)
            Dim dim_MES As Integer
            ' Number of days in the month the period starts in; only a 31-day month can earn the
            ' extra day below.
            dim_MES = System.DateTime.DaysInMonth(Year(mPERIODOc.FechaInicial), Month(mPERIODOc.FechaInicial))
            Dim nPagoConfianza As Integer
            nPagoConfianza = 0

            ' One extra paid day is added only when all five tests hold: a 31-day month, a period
            ' category starting with "Q", a period that closes the month, a worker type starting
            ' with "C", and the PagoConfianza parameter switched on. With Option Strict Off this
            ' And does not short-circuit, so every operand is evaluated.
            If dim_MES = 31 And Mid(mPERIODOc.Categoria, 1, 1) = "Q" And mPERIODOc.IsMesFin = True And Mid(mTRABAJADORc.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                nPagoConfianza = 1
            End If

            Dim nY As Integer
            ' Completed years plus one. A December hire with a period ending the next January
            ' gives 0 + 1 = 1.
            nY = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim Rr() As DataRow
            Dim dVac As Double

            ' The seniority row is found by worker type and year. Apostrophes in the type are
            ' doubled so they cannot break the filter expression. The seniority is compared as
            ' quoted text.
            Rr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" & nY & "'")

            ' Provision = vacation days / 365 × (DNOM + SEPD + DPEND + extra day) × daily wage.
            ' With 12 vacation days, 15 worked days, the extra day and a wage of 300, this gives
            ' 12/365 × 16 × 300 = 157.81.
            If Rr.Length > 0 Then
                'PVAC
                dVac = (CInt(Rr(0)("dias_vacaciones")) / 365) * (mCONCEPTOSc("DNOM").Total + mCONCEPTOSc("SEPD").Total + mCONCEPTOSc("DPEND").Total + nPagoConfianza) * mTRABAJADOR.SueldoDiario
            End If

            ' If no seniority row matches, dVac is still 0, so PVAC is overwritten with zero
            ' rather than left unchanged.
            mCONCEPTOSc("PVAC").Total = dVac
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function


    '--------------------------------------------------------------
    '                      SAR
    '-------------------------------------------------------------
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim mTRABAJADOR_Trab As CLS_TRABAJADORc
            Dim mPERIODO_Per As CLS_PERIODO

            Dim mCONCEPTOS_col_conc As CLS_COLLECTION_CONCEPTOS

            mCONCEPTOS_col_conc = mCONCEPTOS
            mTRABAJADOR_Trab = mTRABAJADOR

            mPERIODO_Per = mPERIODO

            Dim dim_MES As Integer
            ' Same extra-day rule as the vacation provision. It is applied here to the period's
            ' Dias count instead of the worked-day concepts.
            dim_MES = System.DateTime.DaysInMonth(Year(mPERIODO_Per.FechaInicial), Month(mPERIODO_Per.FechaInicial))
            Dim nPagoConfianza As Integer
            nPagoConfianza = 0

            If dim_MES = 31 And Mid(mPERIODO_Per.Categoria, 1, 1) = "Q" And mPERIODO_Per.IsMesFin = True And Mid(mTRABAJADOR_Trab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                nPagoConfianza = 1
            End If

            Dim nDiasFaltas As Integer
            Dim dSAR As Double

            ' The absence total is assigned to an Integer, so a fractional DAUS value is rounded
            ' to a whole number of days.
            nDiasFaltas = mCONCEPTOS_col_conc("DAUS").Total

            ' SAR = integrated wage × (period days + extra day − absences) × 2%. With a wage of
            ' 400, 15 days, no extra day and 2 absences, this is 400 × 13 × 0.02 = 104. Nothing
            ' clamps the day count, so more absences than days gives a negative amount.
            dSAR = (mTRABAJADOR.SueldoIntegrado * (mPERIODO_Per.Dias + nPagoConfianza - nDiasFaltas)) * 0.02

            mCONCEPTOS_col_conc("SAR").Total = dSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ' ------------------------------------------------------------------------------------
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim mCONCEPTOS_col_conc As CLS_COLLECTION_CONCEPTOS

            Dim nTIPO As Integer

            mCONCEPTOS_col_conc = mCONCEPTOS

            nTIPO = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim nY As Integer
            nY = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim Rr() As DataRow
            Dim dVac As Double

            Rr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" & nY & "'")

            If Rr.Length > 0 Then
                'PROPV
                Dim nDiasVacaciones As Integer
                Dim nPorcentajePrima As Double
                ' Both vacation days and the premium percentage come from the same seniority row
                ' used by the vacation provision.
                nDiasVacaciones = Rr(0)("dias_vacaciones")
                nPorcentajePrima = Rr(0)("porcentaje_prima")
                ' Premium = vacation days / 365 × (DNOM + SEPD + DPEND) × daily wage × percentage
                ' / 100, with no extra confidence day. For example, 12 days, 15 worked days, a
                ' wage of 300 and 25% give 12/365 × 15 × 300 × 0.25 = 36.99.
                dVac = (nDiasVacaciones / 365) * (mCONCEPTOS_col_conc("DNOM").Total + mCONCEPTOS_col_conc("SEPD").Total + mCONCEPTOS_col_conc("DPEND").Total) * mTRABAJADOR.SueldoDiario * (nPorcentajePrima / 100)
            End If

            ' As with PVAC, a missing seniority row writes zero.
            mCONCEPTOS_col_conc("PROPV").Total = dVac
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ' ------------------------------------------------------------------------------------

    ' METODOS CONCEPTOS TOTALIZADORES
    ' ------------------------------------------------------------------------------------
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mCONCEPTO As CLS_CONCEPTO
            Dim sCadena As String
            ' The three accumulators are cleared before the loop, so running the method again
            ' rebuilds them instead of adding on top of the earlier result.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The trailing comma makes the search below match a whole key, so a key such as
                ' SUEL cannot match a longer entry such as SUELD.
                sCadena = mCONCEPTO.Clave.Trim + ","
                ' Option Strict is Off, so this And is bitwise: the InStr position is ANDed
                ' with the Booleans (True is -1). The result is non-zero only when the key is
                ' found and all three tests hold. The key must be a whole entry of the list
                ' (spaces stripped), so Conceptos2pSn must end every key with a comma, including
                ' the last.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & sCadena) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True) <> 0 Then
                    ' 2%SN collects each matching amount times the parameter rate, and B2%N keeps
                    ' the untaxed base. A single SUEL concept of 5000 with a rate of 0.02 gives
                    ' 100 and 5000.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' IETU matching is a whole-key test on the comma-separated list with no type or
                ' Totaliza filter, so any matching concept counts, deductions included.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mCONCEPTO As CLS_CONCEPTO
            ' Both totals are reset first so repeated runs do not accumulate.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
                ' NOGR ignores the Totaliza flag, so an AJUSTE perception is counted here whether
                ' or not it is counted in PERC.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ' ------------------------------------------------------------------------------------
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' Only deductions flagged Totaliza add to DEDU; type letters are trimmed but
                ' compared case-sensitively.
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADORc As CLS_TRABAJADORc
            Dim mPERIODOc As CLS_PERIODO

            mCONCEPTOSc = mCONCEPTOS
            mTRABAJADORc = mTRABAJADOR
            mPERIODOc = mPERIODO

            Dim dPYD As Double
            Dim dPagoNeto As Double

            ' Net pay depends on PERC and DEDU already holding this period's totals from the two
            ' totalizer methods.
            dPYD = mCONCEPTOSc("PERC").Total - mCONCEPTOSc("DEDU").Total

            'sobregiros
            If mCONCEPTOSc("DEDU").Total <> 0 Then
                ' An overdraft record is created whenever there are any deductions, and it
                ' receives the net amount even when that amount is positive.
                CLS_CONCEPTO.CreaSobreGiro(mTRABAJADORc.Clave.Trim, mPERIODOc.SecuenciaActual, dPYD, mPERIODOc.Clave.Trim)

                If dPYD < 0 Then
                    ' A negative net becomes a positive overdraft amount. For example, PERC 1000
                    ' and DEDU 1200 give −200, so SGIRO is set to 200. When DEDU is zero, SGIRO is
                    ' not touched by this block.
                    dPagoNeto = dPYD * -1
                    mCONCEPTOSc("SGIRO").Total = dPagoNeto
                Else
                    mCONCEPTOSc("SGIRO").Total = 0
                End If

            End If

            'Aplica Pago Neto Capturado, es nominas no calculadas
            If mCONCEPTOSc("SGIRO").Capturado Then
                ' A captured SGIRO replaces whatever the block above computed with the first
                ' captured amount.
                mCONCEPTOSc("SGIRO").Total = mCONCEPTOSc("SGIRO").Cap1
            End If

            'Reset cheques, efectivo y tarjeta
            mCONCEPTOSc("CHEQ").Total = 0
            ' All three payment channels are cleared so that, at most, one of them carries the net
            ' pay after the branch below.
            mCONCEPTOSc("TOTA").Total = 0
            mCONCEPTOSc("TARJ").Total = 0
            'pago neto cheque, efectivo y tarjeta
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                ' The payment type is trimmed and upper-cased before comparison. The channel
                ' receives the raw net, not SGIRO, so it can be negative. A payment type other
                ' than these three leaves all channels at zero.
                mCONCEPTOSc("TARJ").Total = dPYD
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOSc("CHEQ").Total = dPYD
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCONCEPTOSc("TOTA").Total = dPYD
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only the payment channels are zeroed; PERC, DEDU and SGIRO keep whatever values they
            ' already had.
            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


    ' ------------------------------------------------------------------------------------
    ' METODOS USADOS EN FORMULAS
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part (total minus exempt) is added to one of three buckets chosen by the
            ' Reglamento value 80, 86 or 79. Any other value adds nothing. The buckets are never
            ' reset here, so each call adds on top of what is already there.
            Select Case mCONCEPTO.Reglamento
                Case Is = 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case Is = 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                ' Only perceptions whose total is still zero are filled, so amounts already
                ' computed by formulas are kept.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            ' The first non-zero captured amount wins, checked in order Cap1,
                            ' Cap2, Cap3. A captured concept with all three at zero ends with a
                            ' total of 0.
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
                    ' Exempt is always cleared. The whole total counts as taxable only when
                    ' ClaseCon equals "NORMAL" exactly (untrimmed, same case); otherwise taxable
                    ' is 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                ' Unlike perceptions, every deduction is processed whatever its current total, so
                ' captured amounts always overwrite computed ones.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' Non-captured deductions are sent to the balance routine only when the
                        ' caller enables AplicaSaldos and the concept manages a balance. Otherwise
                        ' their total is left as it was.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that falls strictly before today. This
    ''' method has no exception handler, so parse errors reach the caller.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim sFechaCorta As String
        Dim iMes As Integer = FechaIngreso.Month
        Dim iDia As Integer = FechaIngreso.Day
        Dim dFechaUltimoAniversario As Date

        ' A 29 February hire date uses 28 February in a year that is not a leap year, so the
        ' day/month string stays a valid date.
        If (iMes = 2) And (iDia = 29) Then
            If (System.DateTime.IsLeapYear(System.DateTime.Now.Year) = False) Then
                sFechaCorta = CStr(iDia - 1) & "/" & CStr(iMes) & "/" & System.DateTime.Now.Year.ToString
            Else
                sFechaCorta = CStr(iDia) & "/" & CStr(iMes) & "/" & System.DateTime.Now.Year.ToString
            End If
        Else
            sFechaCorta = CStr(iDia) & "/" & CStr(iMes) & "/" & System.DateTime.Now.Year.ToString
        End If

        ' The day/month/year string is parsed with an explicit day-first pattern, whatever
        ' the current culture.
        dFechaUltimoAniversario = DateTime.ParseExact(sFechaCorta, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' DateDiff counts day boundaries from the anniversary (at midnight) to now, so it is
        ' positive only when the anniversary is before today's date. For a hire on the 10th of
        ' March, running on the 5th of June returns this year's date. Running on the 10th of March
        ' itself returns last year's date.
        If CInt(DateDiff(DateInterval.Day, dFechaUltimoAniversario, System.DateTime.Now)) > 0 Then
            fnUltimoAniversario = dFechaUltimoAniversario
        Else
            ' The previous year's anniversary gets the same 29 February adjustment, checked
            ' against the leap status of that year.
            If (iMes = 2) And (iDia = 29) Then
                If (System.DateTime.IsLeapYear(System.DateTime.Now.Year - 1) = False) Then
                    sFechaCorta = CStr(iDia - 1) & "/" & CStr(iMes) & "/" & CStr(System.DateTime.Now.Year - 1)
                Else
                    sFechaCorta = CStr(iDia) & "/" & CStr(iMes) & "/" & CStr(System.DateTime.Now.Year - 1)
                End If
            Else
                sFechaCorta = CStr(iDia) & "/" & CStr(iMes) & "/" & CStr(System.DateTime.Now.Year - 1)
            End If
            fnUltimoAniversario = DateTime.ParseExact(sFechaCorta, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

    ' ------------------------------------------------------------------------------------
End Class
