' Payroll total formulas for one company's calculation class. Each routine reads and writes the
' Total, Cap, Exento and Gravado values of concepts looked up by key in the shared concept
' collection, using the worker's pay type and the period. The routines share state only through
' that collection and the global gPARAMS02, so call order matters: the net-pay routines read PERC
' and DEDU, which must already hold their totals, and c_01A_DIVISAS_EXTRANJERAS_ reads CHEQ after
' it is set. Each routine catches its own exception, shows it in a message box and returns, so any
' totals written before the failure stay. fnUltimoAniversario is a separate date helper.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.SISTEMA
Imports LORVAVEX.ESPIRIT
Imports MINETRA.LOGICA.SISTEMA
Imports LORVAVEX.ESPIRIT.GENERALES
Imports MINETRA.NOMINA
Imports System.Data.SqlClient
Imports LORVAVEX.SQL
Imports LORVAVEX.ESPIRIT.CALCULO.COLECCIONES
Imports LORVAVEX.ESPIRIT.COMUN
Imports System.Windows.Forms

Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

    '********************************************
    '******** DATOS CORPORATIVOS DE TALVIVEL ****
    '********************************************
    'REVISION DE PERCEPCIONES Y DEDUCCIONES
    'Aplica Sobre giro 03/03/2003
    'NOTA LA CLAVE DEL SOBREGIRO DE ESTA EMPRESA TIENE QUE SER SGIRO
    'DEPENDIENDO DEL ESTADO DE CUENTA DEL TRABAJADOR EN LA SIGUIENTE QUINCENA
    'SE VERIFICA SI ESTE TIENE PARA DEMUESTRA SI NO SE CALCULE. Y se siga cargando su saldo


    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Variables:
        'TARJ POR PERCEPCIÓN (C225)
        'Forma de calcular
        'TARJ = PERC - DEDU

        Try
            ' Net pay is percepciones minus deducciones, e.g. PERC 5000 and DEDU 1200 give 3800.
            ' The pay type is trimmed and upper-cased, so " tarjeta" matches. Card or cheque puts
            ' the amount in CHEQ and zeroes TOTA, cash does the reverse, and any other pay type
            ' leaves both as they were.
            With mCONCEPTOS
                Dim mDeposito As Double
                mDeposito = .Item("PERC").Total - .Item("DEDU").Total

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mDeposito
                    .Item("TOTA").Total = 0

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mDeposito
                    .Item("CHEQ").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same routing as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling. Inside the three nested
    ''' With blocks, an unqualified member such as .SecuenciaActual or .Clave binds to the innermost
    ''' one, mPERIODO, so the worker's key has to be written out as mTRABAJADOR.Clave.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Variables:
        'TARJ POR PERCEPCIÓN (C960)
        'Forma de calcular
        'TARJ = PERC - DEDU

        Try
            With mCONCEPTOS

                With mTRABAJADOR

                    With mPERIODO

                        Dim mDeposito As Double
                        mDeposito = mCONCEPTOS.Item("PERC").Total - mCONCEPTOS.Item("DEDU").Total

                        ' The overdraft step runs only when there are deductions. CreaSobreGiro
                        ' gets the worker key, the period's SecuenciaActual, the net amount (which
                        ' may be negative) and the period key.
                        If mCONCEPTOS.Item("DEDU").Total <> 0 Then
                            Call CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, mDeposito, .Clave.Trim)

                            ' SGIRO holds the shortfall as a positive amount: PERC 1000 and DEDU
                            ' 1300 give a net of -300 and an SGIRO of 300. A non-negative net sets
                            ' SGIRO to 0.
                            If mDeposito < 0 Then
                                Dim mImporte As Double
                                mImporte = mDeposito * -1
                                mCONCEPTOS.Item("SGIRO").Total = mImporte
                            Else
                                mCONCEPTOS.Item("SGIRO").Total = 0

                            End If
                        End If

                        ' The net amount is routed without the overdraft, so in the case above
                        ' CHEQ or TOTA receives -300.
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                            mCONCEPTOS.Item("CHEQ").Total = mDeposito
                            mCONCEPTOS.Item("TOTA").Total = 0

                        ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            mCONCEPTOS.Item("TOTA").Total = mDeposito
                            mCONCEPTOS.Item("CHEQ").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only for card or cheque pay types. CHEQ1 is PERC minus the sum of concepts 51, 59, 65
    ''' and REDO, not minus DEDU. For other pay types CHEQ1 keeps its previous total.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Para el calculo del Total a Depositar en cheque en Moneda Extrangera
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total +
                                                            .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The cash-only counterpart of the routing above. It writes TOTA for EFECTIVO workers and
    ''' never touches CHEQ.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Adds the Exento amount of every concept in the collection and stores the sum in EXEN,
    ''' overwriting it rather than adding to it.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mEXEN As Double = 0
            Dim mconcepto As CLS_CONCEPTO
            For Each mconcepto In mCONCEPTOS
                mEXEN += mconcepto.Exento
            Next
            mCONCEPTOS.Item("EXEN").Total = mEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    'Calcular percepcion gravada
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mconcepto As CLS_CONCEPTO

            Dim mMonedaNacional As Double = 0
            Dim mMonedaExtranjera As Double = 0
            Dim mTimbreFiscal As Double = 0

            ' Gravado amounts are split by Reglamento code 80, 86 or 79 into PGR1, PGR2 and PGR3.
            ' Concepts with any other code are ignored.
            For Each mconcepto In mCONCEPTOS
                Select Case mconcepto.Reglamento
                    Case 80 'REGLAMENTO D
                        mMonedaNacional += mconcepto.Gravado
                    Case 86 'REGLAMENTO V
                        mMonedaExtranjera += mconcepto.Gravado
                    Case 79 'REGLAMENTO E
                        mTimbreFiscal += mconcepto.Gravado
                End Select
            Next

            ' These assignments overwrite. Anything fnREGLAMENTO_IMPUESTOS has already added to
            ' PGR1 to PGR3 is lost if this routine runs after it.
            mCONCEPTOS.Item("PGR1").Total = mMonedaNacional
            mCONCEPTOS.Item("PGR2").Total = mMonedaExtranjera
            mCONCEPTOS.Item("PGR3").Total = mTimbreFiscal
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Para el Calculo del 2% sobre Nomina.
        'Obtener todas las percepciones
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mClave As String
        Try
            ' The three totals are reset first, because the loop below only adds to them. Without
            ' the reset a second run in the same calculation would double them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0 'Base del 2%s/n
            mCONCEPTOS.Item("BIETU").Total = 0 'Base del IETU

            For Each mCONCEPTO In mCONCEPTOS
                ' The key is searched between commas, so every key in Conceptos2pSn
                ' must be followed by a comma, the last one included.
                mClave = "," & mCONCEPTO.Clave.Trim & ","
                ' InStr returns the match position, or 0 when the key is absent. Mixed with the
                ' Boolean tests through non-short-circuit And, the whole condition is non-zero
                ' only when the key is listed, the concept is of type P, its total is non-zero and
                ' it totalizes, and every part is evaluated each time. Worked case: a total of
                ' 1000 with a rate of 0.02 adds 20 to 2%SN and 1000 to B2%N.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), mClave) And mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    'El CONCEPTO ES DE 2% Y SU IMPORTE DEBE DE SER DIFERENTE DE CERO
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total 'Para saber la base
                End If

                'Base del ietu 21/01/2013
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    ' The IETU base appends the trailing comma itself and does not filter by type,
                    ' Totaliza or zero total, so any listed concept adds its Total.
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#Region "Ley 10"
    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into DINCAP, DVAC and DAUS.
    ''' It then zeroes the payable amount: CHEQ for card or cheque, and TOTA for every other pay
    ''' type, including ones that are neither cash nor card.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Cuando se asigno inactividad al trabjador
        'No se calcula la nomina de ese trabajador
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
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

    'MONEDAS EXTRANGERAS
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Forma de calcularlo:
        '01A = 01Acap * Tipo de cambio
        ' el tipo de cambio se captura en los parametros generales

        Dim mMitadDivisas As Double
        Try
            With mPERIODO
                Dim mDiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                With mCONCEPTOS
                    Dim mEfectivo As Double = .Item("50").Total

                    ' The block runs only if 01A has at least one captured amount. Cap1 takes
                    ' priority and is converted with gPARAMS02.TipoCambio; Cap3 is taken as is.
                    ' With a Cap1 of 100 and a rate of 20, 01A becomes 2000 and mMitadDivisas
                    ' 1000. If only Cap2 is set, neither branch assigns, so 01A keeps its total
                    ' and mMitadDivisas stays 0.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                        'Para el calculo de las Divisas
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            mMitadDivisas = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            mMitadDivisas = .Item("01A").Total / 2
                        End If

                        'El monto a pagar en dolares sera:
                        If .Item("61").Cap1 <> 0 Then
                            ' A captured 61 amount wins in Cap1, Cap2, Cap3 order. Otherwise 61 is
                            ' half of 01A minus 65A, e.g. 1000 minus a 65A of 200 gives 800.
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else

                            'Efectivo en divisas sera igual a medio dolar.
                            .Item("61").Total = mMitadDivisas - .Item("65A").Total

                            'Ajuste para el comprobante Fiscal
                            .Item("61").Cap1 = .Item("61").Total
                            ' The computed 61 is written back to Cap1 and flagged as captured,
                            ' then recorded with InsertIncidencia under the worker key, so it
                            ' appears as a captured amount from then on.
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        'El 50% en Cheque
                        If .Item("50").Cap1 <> 0 Then
                            'Monto Capturado en Pesos
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            ' The net amount in CHEQ is subtracted from the captured 50 amount and
                            ' the result is stored back in Cap1 before becoming the total. The
                            ' reduced value is then recorded as an incidence.
                            .Item("50").Total = .Item("50").Cap1

                            'Ajuste para el Comprobante Fiscal
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            'Monto Capturado en Dolares
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            'Monto Capturado en Dolares
                            .Item("50").Total = .Item("50").Cap3
                        Else

                            'Efectivo es el restante en Pesos
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            ' With nothing captured, 50 is the 61 amount minus CHEQ, e.g. 800
                            ' minus a CHEQ of 300 gives 500. It is saved as Cap1, flagged as
                            ' captured and recorded like 61.
                            .Item("50").Total = .Item("50").Cap1

                            'Ajuste para la Comprobante Fiscal
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                        End If

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
            Exit Function
        End Try
    End Function
    'CALCULAR IETU
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'IETU
            Dim mConcepto As CLS_CONCEPTO

            For Each mConcepto In mCONCEPTOS

                ' InStr searches the raw ConceptosIETU text without comma delimiters and converts
                ' the position to a Boolean, non-zero meaning found.
                Dim mConceptoOK As Boolean = InStr(gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim)

            Next

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
            Exit Function
        End Try
    End Function

    'PARA CALCULAR EL IMPUESTO SOBRE LA RENTA
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Procedemos a Heredar el Reglamento de IMPUESTOS, para seguir con el DESGLOSE
        Try
            ' Adds the taxable part of a single concept, Total minus Exento, to the PGR bucket for
            ' its Reglamento code. Being additive, it relies on the buckets having been set or
            ' reset beforehand, and c_PGR1_PERCEPCION_GRAVADA_ overwrites them if it runs later.
            With mCONCEPTO
                Select Case .Reglamento
                    Case 80 'REGLAMENTO D
                        mCONCEPTOS.Item("PGR1").Total += .Total - .Exento
                    Case 86 'REGLAMENTO V
                        mCONCEPTOS.Item("PGR2").Total += .Total - .Exento
                    Case 79 'REGLAMENTO E
                        mCONCEPTOS.Item("PGR3").Total += .Total - .Exento
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                            ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try

            Dim mConcepto As CLS_CONCEPTO
            ' Only concepts of type D are touched. A captured deduction takes its first non-zero
            ' Cap1, Cap2, Cap3 value, or 0 when all are zero, and captured amounts always win over
            ' balance calculation.
            For Each mConcepto In mCONCEPTOS

                'Primero capturamos TODAS las deducciones que NO Calculamos
                If mConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If mConcepto.Capturado Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        'Segundo calculamos los Prestamos.
                        If mConcepto.IsManejaSaldo Then
                            ' Balance-carrying deductions that were not captured are computed by
                            ' fnCALCULaSALDoCONCEPTo from the balances collection and the
                            ' Operacion code, but only when AplicaSaldos is set.
                            Call MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mConcepto, mSALDOS, Operacion)
                        End If
                    End If

                    ' Every deduction ends with Exento and Gravado at 0, so deductions never feed
                    ' EXEN or the PGR buckets built from these fields.
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#End Region

    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaUltimoAniversarioAux As Date
        Dim FechaUltimoAniversario As Date
        Dim vAUXFechaIngreso As String
        ' mdiadeanio holds the hire month and mdiazdelmes the hire day; only these and the current
        ' year build the candidate anniversary.
        Dim mdiadeanio As Integer = FechaIngreso.Month
        Dim mdiazdelmes As Integer = FechaIngreso.Day

        ' A 29 February hire falls back to 28 February when the current year is not a leap year,
        ' so the text always names a real date for ParseExact.
        If mdiadeanio = 2 And mdiazdelmes = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                vAUXFechaIngreso = CStr(mdiazdelmes - 1) & "/" & mdiadeanio & "/" & Date.Now.Year.ToString
            Else
                vAUXFechaIngreso = CStr(mdiazdelmes) & "/" & mdiadeanio & "/" & Date.Now.Year.ToString
            End If
        Else
            vAUXFechaIngreso = CStr(mdiazdelmes) & "/" & mdiadeanio & "/" & Date.Now.Year.ToString
        End If
        ' The text is day/month/year and is read with that exact pattern, whatever the
        ' current culture.
        FechaUltimoAniversarioAux = Date.ParseExact(vAUXFechaIngreso, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' This year's anniversary counts from its own day on. Hired on 15 March and run on
        ' 10 June gives 15 March this year; run on 1 February gives 15 March last year.
        If CInt(DateDiff(DateInterval.Day, FechaUltimoAniversarioAux, Date.Now)) >= 0 Then
            FechaUltimoAniversario = FechaUltimoAniversarioAux
        Else
            ' When this year's anniversary is still ahead, the same month and day are built in the
            ' previous year, with the same 29 February fallback checked against that year. A 29
            ' February hire run before its date in a year following a non-leap year gets 28
            ' February of the prior year.
            If mdiadeanio = 2 And mdiazdelmes = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    vAUXFechaIngreso = CStr(mdiazdelmes - 1) & "/" & mdiadeanio & "/" & CStr(Date.Now.Year - 1)
                Else
                    vAUXFechaIngreso = CStr(mdiazdelmes) & "/" & mdiadeanio & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                vAUXFechaIngreso = CStr(mdiazdelmes) & "/" & mdiadeanio & "/" & CStr(Date.Now.Year - 1)
            End If
            FechaUltimoAniversario = Date.ParseExact(vAUXFechaIngreso, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return FechaUltimoAniversario
    End Function

End Class
