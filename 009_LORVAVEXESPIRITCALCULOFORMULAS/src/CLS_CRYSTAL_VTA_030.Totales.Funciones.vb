' Computes one worker's payroll totals for one period by reading and writing the Total field of
' named concepts in a shared collection keyed by clave. Deduction, exempt, taxable and
' payroll-percentage routines add up amounts into summary concepts. The payment routines split the
' net amount (PERC minus DEDU) into card, cheque or cash according to the worker's payment type,
' so PERC and DEDU must already be totalled when they run. Protected helpers settle captured
' amounts for perception and deduction concepts, and a date helper finds the latest hire-date
' anniversary. Every routine except that date helper catches its own exceptions and shows them in
' a message box, so a failing step leaves partial totals and returns normally to its caller.
Imports System.Data.SqlClient
Imports System.Math
Imports CoreNE.Funciones.Publicas
Imports CoreNE.CLS
Imports CoreNE.Funciones, CoreNE.SCD

Partial Public Class CLS_CRYSTAL_VTA_030 : Implements I_FORMULARIO

#Region " Ciclos Deducciones "

    ''' <summary>
    ''' Sums into DEDU every deduction-type concept that has Totaliza set, and returns no value. For
    ''' example, deductions of 100 and 50 with Totaliza and one of 30 without it leave DEDU at 150.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_CONCEPTO

            ' DEDU is only ever added to below, so it must be zeroed first or a second run would
            ' double it.
            mCONCEPTOS.Item("DEDU").Total = 0.0
            For Each mC In mCONCEPTOS
                If mC.TipoConcepto.Trim = "D" And mC.Totaliza = True Then
                    mCONCEPTOS.Item("DEDU").Total += mC.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Ciclos Cheques "


#Region " Ciclos Costo de Nomina "

    ''' <summary>
    ''' Puts the net pay (PERC minus DEDU) into exactly one of TARJ, CHEQ or TOTA, chosen by the
    ''' trimmed, upper-cased payment type. For example, PERC 5000, DEDU 1200 and type "Tarjeta" give
    ''' TARJ 3800 and zero in the other two. A negative net is stored as it is. A type that matches
    ''' none of the three leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim NetoAPagar As Double
                NetoAPagar = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0.0
                .Item("TOTA").Total = 0.0
                .Item("TARJ").Total = 0.0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NetoAPagar
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same split as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling whenever DEDU is nonzero.
    ''' For example, PERC 1000 and DEDU 1300 give a net of -300: CreaSobreGiro receives -300, SGIRO
    ''' becomes 300, and the selected payment concept also gets -300.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim NetoAPagar As Double
                NetoAPagar = .Item("PERC").Total - .Item("DEDU").Total
                If .Item("DEDU").Total <> 0 Then
                    ' Called with the net whether it is positive or negative. When DEDU is zero
                    ' this call is skipped and SGIRO keeps its previous value.
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, NetoAPagar, mPERIODO.Clave.Trim)

                    If NetoAPagar < 0 Then
                        Dim mSobreGiro As Double = NetoAPagar * -1
                        .Item("SGIRO").Total = mSobreGiro
                    Else
                        .Item("SGIRO").Total = 0.0
                    End If

                End If
                .Item("CHEQ").Total = 0.0
                .Item("TOTA").Total = 0.0
                .Item("TARJ").Total = 0.0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NetoAPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NetoAPagar
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Only for card or cheque payment, and CHEQ1 subtracts the fixed concepts 51, 59, 65 and REDO
    ''' instead of the whole DEDU total. For example, PERC 4000, 51=200, 59=100, 65=0 and REDO=50
    ''' give 3650. For any other payment type CHEQ1 is not touched at all, not even reset.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region " Ciclos Efectivo"

    ''' <summary>
    ''' Writes TOTA as PERC minus DEDU only when the payment type is cash. Otherwise TOTA keeps
    ''' whatever value it already had.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region " Exentos "

    ''' <summary>
    ''' Sets EXEN to the sum of Exento over perception concepts with a nonzero Total, plus concept
    ''' 49 whatever its type or Total. EXEN is assigned at the end rather than added to, so repeated
    ''' runs give the same result.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_CONCEPTO
            Dim mExento As Double = 0.0

            For Each mC In mCONCEPTOS
                If (mC.TipoConcepto.Trim = "P" And mC.Total <> 0) Or mC.Clave.Trim = "49" Then
                    mExento += mC.Exento
                End If
            Next

            mCONCEPTOS.Item("EXEN").Total = mExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part and a non-deductible part using FactorSubcidio as a
    ''' percentage. For example, a factor of 40 and EXEN 1000 give EXDED 400 and EXNDE 600. It reads
    ''' EXEN, so it belongs after c_EXEN_EXENTOS_NOMINA_. A factor of zero leaves both outputs
    ''' unchanged.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Porcentaje As Double = gPARAMS02.FactorSubcidio / 100
                    Dim ExentoDeducible, ExentoNoDeducible As Double
                    ExentoDeducible = .Item("EXEN").Total * Porcentaje
                    ExentoNoDeducible = .Item("EXEN").Total - ExentoDeducible
                    .Item("EXDED").Total = ExentoDeducible
                    .Item("EXNDE").Total = ExentoNoDeducible
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region " Gravados "

    ''' <summary>
    ''' All taxable-perception logic is delegated to GENERA_PERCEPCION_GRAVADA_, and this wrapper
    ''' only adds the error message.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            LORVAVEX.ESPIRIT.MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Ciclos Dos por ciento sobre nomina del mes "

    ''' <summary>
    ''' Builds three accumulators from comma-separated clave lists held in gPARAMS02. These are 2%SN
    ''' (the amount times the payroll-percentage rate), B2%N (its base) and BIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_CONCEPTO
            Dim ClavesConceptos As String

            ' All three are only added to in the loop, so they are zeroed first.
            mCONCEPTOS.Item("2%SN").Total = 0.0
            mCONCEPTOS.Item("B2%N").Total = 0.0
            mCONCEPTOS.Item("BIETU").Total = 0.0

            For Each mC In mCONCEPTOS
                ClavesConceptos = mC.Clave.Trim & ","
                ' The list has its spaces removed and a comma put in front, and the clave is
                ' searched with its trailing comma, so the list "1, 2,3," becomes ",1,2,3," and
                ' clave "2" looks for ",2,", which does not match "12". InStr returns a position,
                ' and any nonzero position counts as True. For example, a matching total of 1000
                ' adds 1000 times the rate to 2%SN and 1000 to B2%N.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & ClavesConceptos) And mC.TipoConcepto.Trim = "P" And mC.Total <> 0 And mC.Totaliza = True Then
                    mCONCEPTOS.Item("2%SN").Total += mC.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mC.Total
                End If

                ' Here the list gets commas on both ends, so a clave matches only as a whole
                ' entry. Unlike the check above, the concept type, a zero total and Totaliza are
                ' not checked.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mC.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += mC.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " No Calculado durante la Incapacidad / ausentismo "

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS. It then zeroes CHEQ
    ''' for card or cheque payment, and zeroes TOTA for any other type, including cash.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Ciclos Especiales "

#Region " 01A Divisas Extranjeras Fonacot "

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim p As CLS_PERIODO = mPERIODO
            Dim c As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMes As Integer = Date.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))
            Dim PagoTDC As Double = c("50").Total
            Dim P61 As Double = 0.0
            Dim Total01A As Double = 0.0
            ' Runs only when at least one of the three captures of 01A is nonzero.
            If c("01A").Cap1 <> 0.0 Or c("01A").Cap2 <> 0.0 Or c("01A").Cap3 <> 0.0 Then
                ' Cap1 is converted with TipoCambio and Cap3 is used as it is; half of the result
                ' feeds concept 61. For example, Cap1 100 and TipoCambio 20 give a Total of 2000
                ' and a half of 1000. If only Cap2 is set, the Total of 01A is left unchanged and
                ' the half stays 0.
                If c("01A").Cap1 <> 0.0 Then
                    c("01A").Total = c("01A").Cap1 * gPARAMS02.TipoCambio
                    Total01A = c("01A").Total / 2

                ElseIf c("01A").Cap3 <> 0.0 Then
                    c("01A").Total = c("01A").Cap3
                    Total01A = c("01A").Total / 2
                End If
                'BUSCANDO EL TOTAL DE DEDUCIONES
                If c("61").Cap1 <> 0.0 Then
                    c("61").Total = c("61").Cap1
                ElseIf c("61").Cap2 <> 0 Then
                    c("61").Total = c("61").Cap2
                ElseIf c("61").Cap3 <> 0.0 Then
                    c("61").Total = c("61").Cap3
                Else
                    c("61").Total = Total01A - c("65A").Total
                    ' The computed value is written back as Cap1, flagged as captured and stored
                    ' as an incidence for the worker, so later runs take the Cap1 branch instead
                    ' of computing again.
                    c("61").Cap1 = c("61").Total
                    c("61").Capturado = True
                    c("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If
                '******************************************
                'BUSCANDO EL TOTAL DE Pago con Targeta - TDC
                If c("50").Cap1 <> 0.0 Then
                    c("50").Cap1 = c("50").Cap1 - c("CHEQ").Total
                    c("50").Total = c("50").Cap1
                    c("50").Capturado = True
                    c("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf c("50").Cap2 <> 0.0 Then
                    c("50").Total = c("50").Cap2
                ElseIf c("50").Cap3 <> 0.0 Then
                    c("50").Total = c("50").Cap3
                Else
                    ' With no capture at all, concept 50 becomes 61 minus CHEQ, for example 850 -
                    ' 300 = 550, and is saved the same way as 61.
                    c("50").Cap1 = c("61").Total - c("CHEQ").Total
                    c("50").Total = c("50").Cap1
                    c("50").Capturado = True
                    c("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region " Ciclo IETU "


    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_CONCEPTO
            Dim mTotaliza As Boolean

            For Each mC In mCONCEPTOS
                mTotaliza = InStr(gPARAMS02.ConceptosIETU, mC.Clave.Trim) <> 0
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region " Fx "

    ''' <summary>
    ''' For perception concepts (type compared case-insensitively) whose Total is still zero, a
    ''' captured concept takes its first nonzero capture in the order Cap1, Cap2, Cap3. An
    ''' uncaptured one stays at zero. Concepts that already have a nonzero Total are skipped
    ''' entirely.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
              ByVal Operacion As String)
        Try
            Dim mC As CLS_CONCEPTO

            For Each mC In mCONCEPTOS
                If mC.TipoConcepto.Trim.ToUpper = "P" And mC.Total = 0.0 Then
                    If mC.Capturado Then
                        If mC.Cap1 <> 0 Then
                            mC.Total = mC.Cap1
                        ElseIf mC.Cap2 <> 0 Then
                            mC.Total = mC.Cap2
                        ElseIf mC.Cap3 <> 0 Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0.0
                        End If
                    End If
                    ' Exento is cleared for every zero-total perception, and Gravado equals Total
                    ' only when ClaseCon is exactly "NORMAL". The comparison is case-sensitive and
                    ' untrimmed. For example, captured with Cap1 0 and Cap2 250 gives Total 250
                    ' and Gravado 250.
                    mC.Exento = 0.0
                    mC.Gravado = IIf(mC.ClaseCon = "NORMAL", mC.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3 when
    ''' Reglamento is 80, 86 or 79. For example, Total 1000, Exento 300 and Reglamento 86 add 700 to
    ''' PGR2. It only adds, and any other Reglamento value adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento

            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, every deduction concept is visited whatever its current Total. A
    ''' captured concept takes its first nonzero capture, or zero if none is set.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                      ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mC As CLS_CONCEPTO

            For Each mC In mCONCEPTOS
                If mC.TipoConcepto.Trim.ToUpper = "D" Then
                    If mC.Capturado Then
                        If mC.Cap1 <> 0 Then
                            mC.Total = mC.Cap1
                        ElseIf mC.Cap2 <> 0 Then
                            mC.Total = mC.Cap2
                        ElseIf mC.Cap3 <> 0 Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0.0
                        End If
                    Else
                        ' An uncaptured deduction is recomputed from balances only when
                        ' AplicaSaldos is set and the concept manages a balance. Otherwise its
                        ' Total is left as it is.
                        If AplicaSaldos AndAlso mC.IsManejaSaldo Then
                            Call LORVAVEX.ESPIRIT.MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mC, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are cleared for
                    ' each one.
                    mC.Exento = 0.0
                    mC.Gravado = 0.0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

#Region "Ultimo aniversario 23/01/2019"
    ''' <summary>
    ''' Returns the most recent hire-date anniversary strictly before today, built as day/month/year
    ''' text in the current year and parsed with Convert.ToDateTime. The text therefore has to be
    ''' read day-first by the current culture. A 29 February hire date becomes 28 February in a
    ''' non-leap year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaTexto, FechaCompletaTex As String
        Dim Dia, Mes, Año As Integer
        Dim FechaUltimoAniversario, FechaAniversario20aAtras As Date
        Dim DiasMes As Integer
        Dim DiferenciaDias As Integer
        DiasMes = 0

        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day

        If Mes = 2 And Dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                FechaTexto = (Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
            Else
                FechaTexto = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If
        Else
            FechaTexto = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If

        FechaUltimoAniversario = Convert.ToDateTime(FechaTexto)

        ' The parsed date is at midnight, so on the anniversary day itself the day difference is
        ' 0. In that case the previous year's date is returned. For example, a hire date of 15
        ' March gives 15 March of year Y when today is 10 June of Y, and 15 March of Y-1 when
        ' today is 1 February of Y.
        DiferenciaDias = DateDiff(DateInterval.Day, FechaUltimoAniversario, Date.Now)

        If DiferenciaDias > 0 Then
            fnUltimoAniversario = FechaUltimoAniversario
        Else
            If Mes = 2 And Dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    FechaCompletaTex = (Dia - 1) & "/" & Mes & "/" & (Date.Now.Year - 1).ToString
                Else
                    FechaCompletaTex = Dia & "/" & Mes & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                FechaCompletaTex = Dia & "/" & Mes & "/" & (Date.Now.Year - 1).ToString
            End If
            fnUltimoAniversario = Convert.ToDateTime(FechaCompletaTex)
        End If
    End Function
#End Region

End Class
