' Payroll formula routines that read and write concept totals in a collection keyed by concept
' code, using the worker's payment type, day counts and global parameters from gPARAMS02. Net pay
' (perceptions minus deductions) is routed into the card, check or cash bucket. Other routines sum
' exempt amounts, split them into deductible parts, build the payroll tax and IETU bases, handle
' foreign-currency pay, apply captured amounts and add taxable parts by regulation code. Several
' routines read totals that others write: EXDED/EXNDE need EXEN first, and concept 50 needs CHEQ,
' so call order matters. Every routine except fnUltimoAniversario catches any exception and shows
' it in a message box instead of raising it, and the Function routines set no return value.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports MinetraLogic
Imports System.Data.SqlClient
Imports Procnasa.v5._2._5._2
Imports MinetraCore.v5._2._5._2
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_TORVAVEX : Implements I_FORMULARIO

    ''' <summary>
    ''' Net pay is PERC minus DEDU. All three payment buckets are cleared first, then only the one
    ''' matching the trimmed, case-insensitive payment type gets the net. Example: PERC 10000, DEDU
    ''' 2500 and type " tarjeta " give TARJ 7500 with CHEQ and TOTA at 0. An unknown type leaves all
    ''' three at 0, and a negative net is stored as it is.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTOTAL As Double
                mTOTAL = .ITEM("PERC").Total - .ITEM("DEDU").Total
                .ITEM("CHEQ").Total = 0
                .ITEM("TOTA").Total = 0
                .ITEM("TARJ").Total = 0


                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .ITEM("TARJ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .ITEM("CHEQ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .ITEM("TOTA").Total = mTOTAL
                End If
            End With


        Catch Ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does the same split as c_CHEQ_NOMINA_ELECTRONICA_, but first handles an overdraft when there
    ''' are deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTOTAL As Double
                mTOTAL = .ITEM("PERC").Total - .ITEM("DEDU").Total

                ' With Option Strict Off, the Double total is tested as a Boolean, so any nonzero
                ' DEDU, even a negative one, enters the block. When DEDU is zero, SGIRO is not
                ' touched and keeps its prior value.
                If .ITEM("DEDU").Total Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mTOTAL, mPERIODO.Clave.Trim)

                    ' SGIRO holds the shortfall as a positive amount. Example: PERC 1000 and DEDU
                    ' 1200 give a net of -200, so SGIRO is 200, while the payment bucket below
                    ' still gets -200.
                    If mTOTAL < 0 Then
                        Dim mMonto As Double
                        mMonto = mTOTAL * -1
                        .ITEM("SGIRO").Total = mMonto
                    Else
                        .ITEM("SGIRO").Total = 0
                    End If
                End If

                .ITEM("CHEQ").Total = 0
                .ITEM("TOTA").Total = 0
                .ITEM("TARJ").Total = 0


                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .ITEM("TARJ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .ITEM("CHEQ").Total = mTOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .ITEM("TOTA").Total = mTOTAL
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only card and check workers get CHEQ1, which is PERC minus concepts 51, 59, 65 and REDO. For
    ''' any other type, CHEQ1 keeps whatever it held.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .ITEM("CHEQ1").Total = .ITEM("PERC").Total - (.ITEM("51").Total + .ITEM("59").Total + .ITEM("65").Total + .ITEM("REDO").Total)
                End With
            End If
        Catch Ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only cash workers get TOTA set to PERC minus DEDU. For other types, TOTA is left as it was.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .ITEM("TOTA").Total = .ITEM("PERC").Total - .ITEM("DEDU").Total
                End With

            End If
        Catch Ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & Ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mITEM As CLS_CONCEPTO
            Dim mEXEN As Double = 0
            With mCONCEPTOS
                For Each mITEM In mCONCEPTOS
                    ' And binds tighter than Or, so the test reads as (type P and nonzero total)
                    ' or key 49. Concept 49 adds its Exento whatever its type or total. VB's And
                    ' and Or evaluate every operand.
                    If mITEM.TipoConcepto.Trim = "P" And mITEM.Total <> 0 Or mITEM.Clave.Trim = "49" Then
                        mEXEN = mEXEN + mITEM.Exento
                    End If
                Next
                .ITEM("EXEN").Total = mEXEN
            End With
        Catch Ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN by FactorSubcidio, a percentage. Example: EXEN 1000 and factor 30 give a
    ''' multiplier of 0.30, so EXDED is 300 and EXNDE is 700. A zero factor skips the split and
    ''' leaves both targets unchanged. EXEN must already be filled by c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPORCENTAJE As Double
                mPORCENTAJE = gPARAMS02.FactorSubcidio
                If mPORCENTAJE Then
                    mPORCENTAJE = mPORCENTAJE / 100
                    Dim mDEDUCIBLE As Double, mNODEDUCIBLE As Double
                    mDEDUCIBLE = .ITEM("EXEN").Total * mPORCENTAJE
                    mNODEDUCIBLE = .ITEM("EXEN").Total - mDEDUCIBLE
                    .ITEM("EXDED").Total = mDEDUCIBLE
                    .ITEM("EXNDE").Total = mNODEDUCIBLE
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & Ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The same three arguments are passed straight through. Any exception raised there
            ' becomes a message box instead of reaching the caller.
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch Ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & Ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The three accumulators are reset because the loop adds with +=. Without the reset,
            ' running the routine again would stack onto the earlier results.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' The commas stop a key from matching inside a longer key, so "1," is not found
                ' in "10," or "51,". Every key in the list needs its own comma, the last one
                ' included.
                Dim mCVE As String = mCONCEPTO.Clave.Trim & ","
                ' Spaces are removed from the parameter list before searching. A concept counts
                ' only if it is also a perception, has a nonzero total and has Totaliza set. Its
                ' total is multiplied directly by _2PorcientoSobreNomina, without dividing by 100
                ' as the subsidy factor is.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & mCVE) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' The IETU list matches the whole key between commas, and it counts concepts of
                ' any type.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If


            Next
        Catch Ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS.
    ''' For card or check workers CHEQ is zeroed; for every other type, including unrecognized ones,
    ''' TOTA is zeroed.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .ITEM("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .ITEM("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .ITEM("DAUS").Total = mTRABAJADOR.DiasAusentismo

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .ITEM("CHEQ").Total = 0
                Else
                    .ITEM("TOTA").Total = 0
                End If
            End With
        Catch Ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & Ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim mDIASENMES As Integer
                Dim mTOTCHEQ As Double
                Dim mCalculo As Double

                mDIASENMES = Date.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))

                With mCONCEPTOS
                    mTOTCHEQ = .ITEM("50").Total

                    ' Nothing happens unless at least one of 01A's three captured amounts is
                    ' nonzero.
                    If .ITEM("01A").Cap1 <> 0 Or .ITEM("01A").Cap2 <> 0 Or .ITEM("01A").Cap3 <> 0 Then
                        ' Cap1 is converted at TipoCambio, while Cap3 is taken as it is, and half
                        ' of the result becomes the base for 61. Example: Cap1 100 at rate 20
                        ' gives 01A 2000 and mCalculo 1000. If only Cap2 is nonzero, neither
                        ' branch runs, so mCalculo stays 0.
                        If .ITEM("01A").Cap1 <> 0 Then
                            .ITEM("01A").Total = .ITEM("01A").Cap1 * gPARAMS02.TipoCambio
                            mCalculo = .ITEM("01A").Total / 2
                        ElseIf .ITEM("01A").Cap3 <> 0 Then
                            .ITEM("01A").Total = .ITEM("01A").Cap3
                            mCalculo = .ITEM("01A").Total / 2
                        End If

                        If .ITEM("61").Cap1 <> 0 Then
                            .ITEM("61").Total = .ITEM("61").Cap1
                        ElseIf .ITEM("61").Cap2 <> 0 Then
                            .ITEM("61").Total = .ITEM("61").Cap2
                        ElseIf .ITEM("61").Cap3 <> 0 Then
                            .ITEM("61").Total = .ITEM("61").Cap3
                        Else
                            ' With nothing captured for 61, it becomes half of 01A minus 65A.
                            ' Example: 1000 - 150 = 850. The figure is written back into Cap1 and
                            ' marked captured, so a later run takes the Cap1 branch and reuses it
                            ' instead of recomputing.
                            .ITEM("61").Total = mCalculo - .ITEM("65A").Total
                            .ITEM("61").Cap1 = .ITEM("61").Total
                            .ITEM("61").Capturado = True
                            .ITEM("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        If .ITEM("50").Cap1 <> 0 Then
                            ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                            .ITEM("50").Total = .ITEM("50").Cap1
                            .ITEM("50").Capturado = True
                            .ITEM("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ' Cap2 and Cap3 values are used without marking the concept captured or
                        ' inserting an incidence, unlike Cap1 and the computed case.
                        ElseIf .ITEM("50").Cap2 <> 0 Then
                            .ITEM("50").Total = .ITEM("50").Cap2
                        ElseIf .ITEM("50").Cap3 <> 0 Then
                            .ITEM("50").Total = .ITEM("50").Cap3
                        Else
                            ' Uses CHEQ as it stands at this point, so the net-pay split must
                            ' already have run. Example: 61 of 850 minus CHEQ 300 gives 550.
                            .ITEM("50").Cap1 = .ITEM("61").Total - .ITEM("CHEQ").Total
                            .ITEM("50").Total = .ITEM("50").Cap1
                            .ITEM("50").Capturado = True
                            .ITEM("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                    End If

                End With
            End With
        Catch Ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & Ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mITEM As CLS_CONCEPTO
            For Each mITEM In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mITEM.Clave.Trim) Then
                End If
            Next
        Catch Ex As Exception
            MessageBox.Show("c_IETU() : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills only perceptions whose total is still zero, so totals already computed are kept. A
    ''' captured perception takes its first nonzero captured amount, else 0. Every zero-total
    ''' perception then gets Exento reset to 0, and it is fully taxable only when ClaseCon is
    ''' exactly "NORMAL"; the type test is trimmed and case-insensitive.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mITEM As CLS_CONCEPTO

            For Each mITEM In mCONCEPTOS

                If mITEM.TipoConcepto.Trim.ToUpper = "P" And mITEM.Total = 0 Then
                    If mITEM.Capturado Then
                        If mITEM.Cap1 <> 0 Then
                            mITEM.Total = mITEM.Cap1
                        ElseIf mITEM.Cap2 <> 0 Then
                            mITEM.Total = mITEM.Cap2
                        ElseIf mITEM.Cap3 <> 0 Then
                            mITEM.Total = mITEM.Cap3
                        Else
                            mITEM.Total = 0
                        End If
                    End If

                    mITEM.Exento = 0
                    mITEM.Gravado = IIf(mITEM.ClaseCon = "NORMAL", mITEM.Total, 0)

                End If

            Next
        Catch Ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3 according to
    ''' Reglamento 80, 86 or 79. Any other code is ignored. Example: Total 1200, Exento 200 and code
    ''' 86 add 1000 to PGR2. The targets accumulate across calls, starting from whatever they
    ''' already hold.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80 'Percepcion gravada
                        .ITEM("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 86 'Pagos por separacion
                        .ITEM("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                    Case 79 'Pagos por retiro o jubilacion
                        .ITEM("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                End Select
            End With
        Catch Ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every deduction is handled whatever its current total. A captured deduction takes its first
    ''' nonzero captured amount, else 0. A deduction that is not captured goes to
    ''' fnCALCULaSALDoCONCEPTo only when AplicaSaldos is set and the concept manages a balance.
    ''' Otherwise its total is left alone. Exento and Gravado end at 0 for every deduction.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mITEM As CLS_CONCEPTO

            For Each mITEM In mCONCEPTOS

                If mITEM.TipoConcepto.Trim.ToUpper = "D" Then
                    If mITEM.Capturado Then
                        If mITEM.Cap1 <> 0 Then
                            mITEM.Total = mITEM.Cap1
                        ElseIf mITEM.Cap2 <> 0 Then
                            mITEM.Total = mITEM.Cap2
                        ElseIf mITEM.Cap3 <> 0 Then
                            mITEM.Total = mITEM.Cap3
                        Else
                            mITEM.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If mITEM.IsManejaSaldo Then
                            Call fnCALCULaSALDoCONCEPTo(mITEM, mSALDOS, Operacion)
                        End If

                    End If

                    mITEM.Exento = 0
                    mITEM.Gravado = 0

                End If

            Next
        Catch Ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & Ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of the hire date if DateDiff counts it as already passed.
    ''' Otherwise it returns the same day one year earlier. Example: hired 15/3, run on 10/1, so
    ''' this year's date lies ahead and the result is 15/3 of last year. The result has no time
    ''' part.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim mMes As Integer
        Dim mDia As Integer
        Dim mFecha1 As Date
        Dim mFecha2 As Date
        Dim mDias As Integer
        Dim mCadena As String
        mMes = FechaIngreso.Month
        mDia = FechaIngreso.Day

        ' A 29 February hire date is moved to the 28th in a non-leap year. Without this,
        ' ParseExact would throw on a date that does not exist.
        If mMes = 2 And mDia = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year) Then
                ' Arithmetic binds tighter than &, so mDia - 1 is computed before being joined,
                ' giving "28/2/yyyy".
                mCadena = mDia - 1 & "/" & mMes & "/" & Date.Now.Year.ToString
            Else
                mCadena = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
            End If
        Else
            mCadena = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
        End If

        ' The d/m/yyyy string is parsed with that exact layout, whatever the current culture.
        mFecha1 = DateTime.ParseExact(mCadena, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        mDias = DateAndTime.DateDiff(DateInterval.Day, mFecha1, Date.Now)

        ' Zero or a negative count means the anniversary has not passed yet, so the previous year
        ' is built instead.
        If mDias > 0 Then
            fnUltimoAniversario = mFecha1
        Else
            If mMes = 2 And mDia = 29 Then
                If Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    ' Date.Now.Year - 1 is evaluated before concatenation, and the leap-year check
                    ' applies to that earlier year.
                    mCadena = mDia - 1 & "/" & mMes & "/" & Date.Now.Year - 1
                Else
                    mCadena = mDia & "/" & mMes & "/" & Date.Now.Year - 1
                End If
            Else
                mCadena = mDia & "/" & mMes & "/" & Date.Now.Year - 1
            End If

            mFecha2 = DateTime.ParseExact(mCadena, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

            fnUltimoAniversario = mFecha2
        End If

    End Function

End Class
End Namespace
