' Payroll formulas that each take a worker, a period and the concept collection, read other
' concepts' totals by key, and write a result into one or more concept totals. Order matters: PERC
' and DEDU must be totaled before the net-pay functions read them, and EXEN must be totaled before
' it is split into deductible and non-deductible parts. Each function catches its own errors and
' shows them in a message box, leaving any totals already written. The protected helpers fill
' perception and deduction totals from manual captures, with Cap1 taking precedence over Cap2 and
' Cap2 over Cap3. They also route taxable amounts into the PGR buckets, and fnUltimoAniversario
' finds the latest past hiring anniversary.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports MinetraCore.MOD_MINETRA
Imports LORVAVEX.ESPIRIT.MOD_GENERAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Computes the vacation-premium provision: vacation days per year and premium percent come
    ''' from the seniority table, then are applied to the days paid this period times the daily
    ''' salary.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Concepto = mCONCEPTOS

            Dim Antiguedad As Integer
            ' Completed years of service plus one. Hired in December with a period ending the next
            ' January gives 0 + 1 = 1.
            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dr2 As DataRow()
            ' The row must match the worker type and this exact seniority value; a seniority with
            ' no table row leaves PROPV at zero.
            dr2 = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            Dim dias_vacaciones As Integer
            Dim prima_vacacional As Double
            Dim PROPV As Double
            If dr2.Length > 0 Then
                dias_vacaciones = dr2(0)("dias_vacaciones")
                prima_vacacional = dr2(0)("porcentaje_prima")
                ' Example: 12 vacation days, a 25% premium, 15 days paid (DNOM+DPEND+SEPD) and a
                ' 300 daily salary give 12/365*15*300*0.25 ≈ 36.99.
                PROPV = ((dias_vacaciones / 365) * (Concepto("DNOM").Total + Concepto("DPEND").Total + Concepto("SEPD").Total)) * mTRABAJADOR.SueldoDiario * (prima_vacacional / 100)
            End If
            ' Runs even when no row matched, so PROPV is reset to 0 rather than keeping a previous
            ' total.
            Concepto("PROPV").Total = PROPV
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The SAR provision is 2% of the integrated salary times the net days. Net days are the sum of
    ''' DNOM, SEPD, DVAC, DPEND, DIASC and DIASZ, less absence days.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim SAR As Double
            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Concepto = mCONCEPTOS
            Dim DiasAusentismo As Integer
            ' Assigned to an Integer, so a fractional DAUS total is rounded to a whole number
            ' before it is subtracted.
            DiasAusentismo = Concepto("DAUS").Total
            Dim DiasTrabajados As Double
            DiasTrabajados = (Concepto("DNOM").Total + Concepto("SEPD").Total + Concepto("DVAC").Total + Concepto("DPEND").Total + Concepto("DIASC").Total + Concepto("DIASZ").Total)
            ' Example: an integrated salary of 400, 15 summed days and DAUS 2 give 400*13*0.02 =
            ' 104.
            SAR = (mTRABAJADOR.SueldoIntegrado * (DiasTrabajados - DiasAusentismo)) * 0.02  'SALARIO_INTEGRADO *(#1DNOM+#SEPD+#DVA+#DPEND-#DAUS)*.02
            Concepto("SAR").Total = SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals every perception marked Totaliza into PERC. It also totals every perception of class
    ''' AJUSTE into NOGR, so one concept can count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Try

            ' Both targets are built with +=, so they must be zeroed first or a second run would
            ' add onto the old sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += Concepto.Total
                End If
                If Concepto.TipoConcepto.Trim = "P" And Concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += Concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Try

            ' Zeroed first because the loop accumulates into it; only deductions with Totaliza set
            ' are added.
            mCONCEPTOS("DEDU").Total = 0

            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += Concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU. It is written to exactly one of TARJ, CHEQ or TOTA according to
    ''' the payment type, which is trimmed and compared case-insensitively.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Dim Neto As Double
            Concepto = mCONCEPTOS

            Neto = Concepto("PERC").Total - Concepto("DEDU").Total

            ' All three are cleared first, so a payment type other than the three listed leaves
            ' every payment concept at zero.
            Concepto("CHEQ").Total = 0
            Concepto("TOTA").Total = 0
            Concepto("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                Concepto("TARJ").Total = Neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Concepto("CHEQ").Total = Neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Concepto("TOTA").Total = Neto
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as c_CHEQ_NOMINA_ELECTRONICA_, but when there are deductions it first registers an
    ''' overdraft through CreaSobreGiro. It also records in SGIRO any shortfall of net pay below
    ''' zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Concepto As CLS_COLLECTION_CONCEPTOS
            Dim mSobreGiro As Double

            Concepto = mCONCEPTOS

            Dim Neto As Double


            Neto = Concepto("PERC").Total - Concepto("DEDU").Total

            'SI TIENE DEDUCCIONES ES PORQUE LE HICIERON UN DESCUENTO ANTES DEL TIMBRADO, POR LO TANTO TRATA DE CREAR UN SOBREGIRO
            If Concepto("DEDU").Total <> 0 Then
                ' Called with the net whether positive or negative. When DEDU is zero, neither
                ' this call nor the SGIRO update runs, so SGIRO keeps its prior value.
                CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Neto, mPERIODO.Clave.Trim)
                If Neto < 0 Then
                    ' Example: PERC 1000 and DEDU 1250 give Neto -250, so SGIRO becomes 250. The
                    ' payment concept chosen below still receives -250.
                    mSobreGiro = Neto * (-1)
                    Concepto("SGIRO").Total = mSobreGiro
                Else
                    Concepto("SGIRO").Total = 0
                End If

            End If

            Concepto("CHEQ").Total = 0
            Concepto("TOTA").Total = 0
            Concepto("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                Concepto("TARJ").Total = Neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Concepto("CHEQ").Total = Neto
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Concepto("TOTA").Total = Neto
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Only card and check payees get CHEQ1; for any other payment type CHEQ1 is left
            ' unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim Concepto As CLS_COLLECTION_CONCEPTOS
                Concepto = mCONCEPTOS

                ' Example: PERC 8000 with 51=500, 59=300, 65=200 and REDO=0 gives CHEQ1 = 7000.
                Concepto("CHEQ1").Total = Concepto("PERC").Total - (Concepto("51").Total + Concepto("59").Total + Concepto("65").Total + Concepto("REDO").Total) 'PERC - (51 + 59 + 65 +REDO)

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Only cash payees are handled; TOTA is otherwise left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim Concepto As CLS_COLLECTION_CONCEPTOS
                Concepto = mCONCEPTOS

                Concepto("TOTA").Total = Concepto("PERC").Total - Concepto("DEDU").Total 'PERC - DEDU

            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Exento amount of every perception with a nonzero total into EXEN, whether or not
    ''' the concept is marked Totaliza.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim Exentos As Double

            Exentos = 0
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 Then
                    Exentos += Concepto.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = Exentos

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Exen As Double
            Dim PorcientoExen As Double
            Dim ExenDed As Double
            Dim Concepto As CLS_COLLECTION_CONCEPTOS

            Concepto = mCONCEPTOS
            ' With a zero factor, EXDED and EXNDE keep whatever totals they already had.
            If gPARAMS02.FactorSubcidio <> 0 Then
                PorcientoExen = gPARAMS02.FactorSubcidio / 100
                ' Example: EXEN 1000 and a factor of 53 give EXDED 530 and EXNDE 470; the two
                ' always add back to EXEN.
                ExenDed = Concepto("EXEN").Total * PorcientoExen
                Exen = Concepto("EXEN").Total - ExenDed
                Concepto("EXDED").Total = ExenDed
                Concepto("EXNDE").Total = Exen
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The gravado calculation is delegated entirely to the shared module routine, which
            ' receives the same three arguments.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the payroll-tax base B2%N and the tax 2%SN from perceptions listed in Conceptos2pSn,
    ''' and BIETU from concepts listed in ConceptosIETU.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim concepto As CLS_CONCEPTO
        Dim Conceptovb As String
        Try
            ' All three are accumulated inside the loop, so they are cleared first.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each concepto In mCONCEPTOS
                Conceptovb = concepto.Clave.Trim + ","
                ' The list, with spaces removed and a comma added in front, is searched for
                ' ",KEY,". Each listed key therefore needs a comma after it: "01,02," matches both
                ' keys, but "01,02" matches only 01. The concept must also be a perception with a
                ' nonzero total and Totaliza set.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Conceptovb) And concepto.TipoConcepto.Trim = "P" And concepto.Total <> 0 And concepto.Totaliza Then
                    ' If the parameter holds 0.02, a listed perception of 1000 adds 20 to 2%SN and
                    ' 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total += concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += concepto.Total
                End If
                ' This is matched as a whole comma-delimited key and for any concept type or
                ' Totaliza flag, so BIETU also takes listed deductions.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & concepto.Clave.Trim & ",") Then mCONCEPTOS("BIETU").Total += concepto.Total
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For a worker who is not calculated, only the day counters come from the worker record. The
    ''' check payment (card or check) or the cash payment (any other type) is set to zero.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasMensuales As Integer
            With mPERIODO
                ' The days of the month are taken from the month of the period's start date.
                DiasMensuales = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial)) 'DIAS DEL MES TIPO DE CAMBIO
                Dim DiasAplicados As Double
                With mCONCEPTOS
                    DiasAplicados = .Item("50").Total
                    Dim SueldoQuicesenal As Double
                    ' This runs only when 01A has a manual capture. Cap2, like Cap3, is taken as
                    ' the salary already in local currency.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        'SI TIENE LA CAPTURA MANUAL
                        If .Item("01A").Cap1 <> 0 Then
                            'SUELDO MENSUAL REAL EN DIVISAS * TIPO DE CAMBIO DEL DOLAR DE LOS PARAMETROS
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ' Example: a Cap1 of 2000 in foreign currency at an exchange rate of
                            ' 17.5 gives 01A = 35000 and a half amount of 17500.
                            SueldoQuicesenal = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap2
                            SueldoQuicesenal = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            SueldoQuicesenal = .Item("01A").Total / 2
                        End If

                        'MOVIMIENTO MANUAL EN DIVISAS

                        'verifica si tiene menos del mes completo 
                        If .Item("61").Cap1 <> 0 Then
                            ' A manual capture on 61 wins; otherwise 61 is derived from half of
                            ' 01A.
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' Half of 01A less 65A, e.g. 17500 - 500 = 17000. It is saved back as
                            ' Cap1, marked captured and stored as an incidence, so later runs take
                            ' the capture branch above.
                            .Item("61").Total = SueldoQuicesenal - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        ' When 50 has a Cap1, that capture is reduced by CHEQ, written back and
                        ' stored again as an incidence. CHEQ must therefore be computed before
                        ' this runs.
                        If .Item("50").Cap1 <> 0 Then
                            'aqui tiene que restar 
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            'aqui tiene que restar 
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Try
            For Each Concepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills perceptions that still have a zero total. A captured one takes its first nonzero
    ''' capture, in the order Cap1, Cap2, Cap3, or 0 if none is nonzero.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                ' Perceptions with a nonzero total are skipped entirely, so their Exento and
                ' Gravado are not touched.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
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
                    End If
                    mCONCEPTO.Exento = 0
                    ' The class is compared without trimming: exactly "NORMAL" makes the whole
                    ' total taxable, and any other class makes it 0. Exento is always reset to 0
                    ' first.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the taxable part (total minus exempt) of one concept to PGR1, PGR2 or PGR3 for
    ''' Reglamento 80, 86 or 79. Other values add nothing, and the buckets are never reset here.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Processes every deduction regardless of its current total. A captured deduction takes its
    ''' first nonzero capture; otherwise its balance logic runs when AplicaSaldos is set and the
    ''' concept keeps a balance.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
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
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                ' Non-captured deductions without balance handling, or with
                                ' AplicaSaldos False, keep their existing Total.
                                Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are always zeroed.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the most recent hiring anniversary strictly before today, searching this year and
    ''' then last year. The date is built as a day/month/year string and parsed with the current
    ''' culture's date format.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        Dim mfecha As String
        ' A February 29 hire date becomes February 28 when the current year is not a leap year.
        If mes = 2 And dia = 29 Then
            If System.DateTime.IsLeapYear(Date.Now.Year) = False Then
                mfecha = CStr(dia - 1) + "/" + CStr(mes) + "/" + Date.Now.Year.ToString
                ' Jumps past the general assignment, which would otherwise overwrite the string
                ' with day 29.
                GoTo primera
            End If
        End If

        mfecha = CStr(dia) + "/" + CStr(mes) + "/" + Date.Now.Year.ToString

primera:
        Dim fechacambiada As Date = Convert.ToDateTime(mfecha)

        ' Uses a day count, so an anniversary falling today gives 0 and is treated as not yet
        ' past, returning last year's date instead.
        If DateDiff(DateInterval.Day, fechacambiada, Date.Now) > 0 Then
            fnUltimoAniversario = fechacambiada
        Else
            If mes = 2 And dia = 29 Then
                ' The same February 29 adjustment is applied to the previous year.
                If System.DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    mfecha = CStr(dia - 1) + "/" + CStr(mes) + "/" + CStr(Date.Now.Year - 1)
                    GoTo segunda
                End If
            End If

            mfecha = CStr(dia) + "/" + CStr(mes) + "/" + CStr(Date.Now.Year - 1)


segunda:
            fnUltimoAniversario = Convert.ToDateTime(mfecha)
        End If

    End Function
End Class
