' Payroll receipt routines that fill in totals, exempt and taxable bases, payroll-tax bases and
' foreign-currency amounts by writing to the Total, Cap and flag fields of concepts looked up by
' key in the shared concept collection. Each public c_ routine is one step: it reads totals that
' earlier steps must already have set, such as PERC, DEDU, CHEQ or EXEN, and overwrites or
' accumulates others. Pay type, read from the worker and compared trimmed and upper-cased, decides
' which net-pay concept is filled or cleared. Any exception stops the rest of that routine and is
' shown in a message box with the routine name, and the caller never sees it. The protected
' helpers apply captured amounts to perceptions and deductions and add taxable parts into the PGR
' buckets.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO
#Region " CONCEPTOS DE UTILERIA AL RECIBO "

#Region "RECIBO CHEQUE O TRANSFERENCIA ELECTRONICA"
    ''' <summary>
    ''' Net pay for card or cheque workers is perceptions minus concepts 51, 59, 65 and REDO. For
    ''' example, PERC 10000, 51 = 1200, 59 = 300, 65 = 500 and REDO 0.25 give CHEQ1 = 7999.75. For
    ''' other pay types CHEQ1 is left as it was.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .item("CHEQ1").Total = .item("PERC").Total - (.item("51").Total + .item("59").Total + .item("65").Total + .item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .item("TOTA").Total = .item("PERC").Total - .item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Rebuilds EXEN from nothing each run. It sums Exento over perceptions with a nonzero total,
    ''' and over concept 49 whatever its type or total. An empty collection gives 0.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mEXENTOS As Double = 0.0
            For Each mCONCEPTO In mCONCEPTOS
                ' The type test is an exact match on "P" after trimming, so a lower-case "p" is
                ' skipped here, unlike in fnAplicaPercepciones.
                If ((mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0#)) Or mCONCEPTO.Clave.Trim = "49" Then
                    mEXENTOS = mEXENTOS + mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.item("EXEN").Total = mEXENTOS
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' With a zero factor, EXDED and EXNDE are not touched and keep whatever values
                ' they already had.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mPORCENTAJE As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mDEDUCIBLE As Double = .item("EXEN").Total * mPORCENTAJE
                    Dim mNODEDUCIBLE As Double = .item("EXEN").Total - mDEDUCIBLE
                    .item("EXDED").Total = mDEDUCIBLE
                    .item("EXNDE").Total = mNODEDUCIBLE
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------------------------
        '                   Percepciones Adicionales que no son semaforismo
        '--------------------------------------------------------------------------------------
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCLAVE As String
        Try
            With mCONCEPTOS
                ' The three targets are zeroed first because the loop adds to them with +=, so
                ' running the routine again does not double them.
                .item("2%SN").Total = 0
                .item("B2%N").Total = 0
                .item("BIETU").Total = 0
                For Each mCONCEPTO In mCONCEPTOS
                    ' The key is matched as a whole entry of the comma-separated Conceptos2pSn
                    ' list, so the list must end each key with a comma.
                    mCLAVE = mCONCEPTO.Clave.Trim + ","
                    ' Only listed perceptions with a nonzero total and Totaliza set count.
                    ' _2PorcientoSobreNomina is used directly as a multiplier with no division by
                    ' 100, so it must hold a fraction.
                    If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & mCLAVE) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True Then
                        .item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .item("B2%N").Total += mCONCEPTO.Total
                    End If
                    ' Here the list is wrapped in commas on both sides, with spaces removed, so
                    ' "01, 05" becomes ",01,05,". Key 05 matches as ",05,", but key 0 does not
                    ' match. No type or total filter applies to BIETU.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                        .item("BIETU").Total += mCONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies incapacity and absence days into display concepts, then zeroes the net-pay concept
    ''' that belongs to the pay type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------------------------
        '                   PARA CUANDO ESTE INCAPACITADO COMPLETAMENTE EN RECIBO CHEQUE NO MOSTRAR EN CHEQUE EN RECIBO EFECTIVO CUANDO ESTA INCAPACITADO COMPLETAMENTE NO MOSTRAR EL "TOTA"
        '--------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                .item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                If (UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA") Or (UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE") Then
                    .item("CHEQ").Total = 0
                Else
                    .item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function
#Region "CONCEPTO PARA DIVISAS EXTRANJERAS"
    ''' <summary>
    ''' Runs only when some capture of 01A is nonzero. A Cap1 amount is converted with TipoCambio,
    ''' while Cap3 is taken as it is. If only Cap2 is set, 01A.Total is left alone and TCDIA stays
    ''' 0.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TCDIA As Double = 0
        Try
            With mPERIODO
                Dim MADUR As Double = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                With mCONCEPTOS
                    Dim TOTA As Double = .item("50").Total
                    If .item("01A").Cap1 <> 0 Or .item("01A").Cap2 <> 0 Or .item("01A").Cap3 <> 0 Then
                        If .item("01A").Cap1 <> 0 Then
                            .item("01A").Total = .item("01A").Cap1 * gPARAMS02.TipoCambio
                            ' Half of 01A is the default for concept 61. For example, Cap1 500 at
                            ' TipoCambio 20 gives 01A = 10000 and TCDIA = 5000.
                            TCDIA = .item("01A").Total / 2
                        ElseIf .item("01A").Cap3 <> 0 Then
                            .item("01A").Total = .item("01A").Cap3
                            TCDIA = .item("01A").Total / 2
                        End If
                        ' A captured 61 wins, in the order Cap1, then Cap2, then Cap3. Otherwise
                        ' 61 is TCDIA minus 65A (5000 − 800 = 4200), stored as a Cap1 capture and
                        ' registered as an incidence for the worker.
                        If .item("61").Cap1 <> 0 Then
                            .item("61").Total = .item("61").Cap1
                        ElseIf .item("61").Cap2 <> 0 Then
                            .item("61").Total = .item("61").Cap2
                        ElseIf .item("61").Cap3 <> 0 Then
                            .item("61").Total = .item("61").Cap3
                        Else
                            .item("61").Total = TCDIA - .item("65A").Total
                            .item("61").Cap1 = .item("61").Total
                            .item("61").Capturado = True
                            .item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        ' Must run after 61 because the fallback uses 61.Total. CHEQ must already
                        ' be computed: with 61 = 4200 and CHEQ 3000, 50 becomes 1200. A Cap1 value
                        ' is itself reduced by CHEQ and written back as a captured incidence.
                        If .item("50").Cap1 <> 0 Then
                            .item("50").Cap1 = .item("50").Cap1 - .item("CHEQ").Total
                            .item("50").Total = .item("50").Cap1
                            .item("50").Capturado = True
                            .item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .item("50").Cap2 <> 0 Then
                            .item("50").Total = .item("50").Cap2
                        ElseIf .item("50").Cap3 <> 0 Then
                            .item("50").Total = .item("50").Cap3
                        Else
                            .item("50").Cap1 = .item("61").Total - .item("CHEQ").Total
                            .item("50").Total = .item("50").Cap1
                            .item("50").Capturado = True
                            .item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
#End Region

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                    'IMPUESTOS Y PRVISIONES DE LEY
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#End Region


#Region "   REGLAMENTO DE IMPUESTOS "
    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3 by its
    ''' Reglamento (80, 86 or 79). Other Reglamento values are ignored. Because it accumulates, the
    ''' buckets must be reset before a pass over all concepts.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles only perceptions whose Total is still zero, so a total computed earlier is never
    ''' overwritten. A captured concept takes its first nonzero capture, checked in the order Cap1,
    ''' Cap2, Cap3.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado = True Then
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
                    ' Exempt is reset for every matched perception. The whole total counts as
                    ' taxable only when ClaseCon is exactly "NORMAL", with no trimming or case
                    ' folding; otherwise taxable is 0.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current total. A captured
    ''' deduction replaces its total with the first nonzero capture, or with 0 if no capture is
    ''' nonzero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado = True Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = (mCONCEPTO.Cap1)


                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = (mCONCEPTO.Cap2)


                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = (mCONCEPTO.Cap3)


                        Else
                            mCONCEPTO.Total = 0

                        End If
                    ElseIf AplicaSaldos = True AndAlso mCONCEPTO.IsManejaSaldo = True Then
                        MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are always
                    ' cleared.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that falls strictly before today, using
    ''' the system clock. For example, with entry 15/3/2010: on 10/6/2024 it returns 15/3/2024, and
    ''' on 1/3/2024 it returns 15/3/2023.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        ''MODIFICADO PARA VALIDAR EL AÑO BISIESTO
        Dim FECHASTR As String
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        ' A 29 February entry date falls back to 28 February in years that have no 29th, so the
        ' date string can always be parsed.
        If mes = 2 And dia = 29 Then
            '//////PARA CALCULAR EL AÑO BISIESTO SI ES UN AÑO NO BISIESTO EL CUMPLEAÑOS SE MUEVE UN DIA ANTES QUE ES EL 28 DE FEBRERO
            If DateTime.IsLeapYear(DateTime.Now.Year) = False Then
                '//////EL DIA 
                FECHASTR = CStr(dia - 1) & "/" & mes & "/" & DateTime.Now.Year.ToString
            Else
                FECHASTR = CStr(dia) & "/" & mes & "/" & DateTime.Now.Year.ToString
            End If
        Else
            FECHASTR = CStr(dia) & "/" & mes & "/" & DateTime.Now.Year.ToString
        End If


        ' The string is built day first ("d/m/yyyy") and parsed with that exact pattern, so the
        ' current culture does not change how it is read.
        Dim FechaUltimo As DateTime = DateTime.ParseExact(FECHASTR, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' On the anniversary day itself the day difference is 0, so the previous year's date is
        ' returned.
        If CInt(DateDiff(DateInterval.Day, FechaUltimo, Date.Now)) > 0 Then
            fnUltimoAniversario = FechaUltimo
        Else
            ''MODIFICADO PARA VALIDAR EL AÑO BISIESTO
            Dim FECHASTRANT As String
            ' The same leap-year fallback is checked against the previous year, because that is
            ' the year this string is built for.
            If mes = 2 And dia = 29 Then
                '//////PARA CALCULAR EL AÑO BISIESTO SI ES UN AÑO NO BISIESTO EL CUMPLEAÑOS SE MUEVE UN DIA ANTES QUE ES EL 28 DE FEBRERO
                If DateTime.IsLeapYear(DateTime.Now.Year - 1) = False Then
                    '//////EL DIA 
                    FECHASTRANT = CStr(dia - 1) & "/" & mes & "/" & DateTime.Now.Year - 1
                Else
                    FECHASTRANT = CStr(dia) & "/" & mes & "/" & DateTime.Now.Year - 1
                End If
            Else
                FECHASTRANT = CStr(dia) & "/" & mes & "/" & DateTime.Now.Year - 1
            End If
            fnUltimoAniversario = DateTime.ParseExact(FECHASTRANT, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Function

End Class
