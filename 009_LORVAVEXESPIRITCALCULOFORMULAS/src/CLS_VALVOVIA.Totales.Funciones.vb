' Payroll calculations that read a worker's concept collection and write the computed Total,
' Exento and Gravado values back into the same CLS_CONCEPTO objects, so later steps read what
' earlier ones stored. Each concept's captured amounts sit in Cap1, Cap2 and Cap3, and the first
' nonzero one wins. c_01A_DIVISAS_EXTRANJERAS_ must fill concept 61 before concept 50, because
' 50's default is taken from 61. Every method except fnUltimoAniversario catches its own
' exceptions and shows them in a MessageBox instead of rethrowing. fnUltimoAniversario works out a
' hire date's most recent anniversary relative to today.
Imports System.Convert
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows
Imports Microsoft.VisualBasic

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Runs only when some capture of 01A is nonzero. Cap1 is converted by gPARAMS02.TipoCambio,
    ''' while Cap2 or Cap3 are used as they are. Half of that total becomes the default net pay in
    ''' 61, and 50 is then 61 less CHEQ. Example: Cap1=100 and TipoCambio=20 give a 01A total of
    ''' 2000 and a half of 1000; with 65A=150, 61 becomes 850; with CHEQ=300, 50 becomes 550.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)  'CONCEPTO 01A   
        Try
            With mPERIODO
                Dim Nodias As Integer = System.DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                With mCONCEPTOS
                    Dim TotalExtranjeros As Double = .Item("50").Total
                    Dim Extranjeros As Double
                    ' Or does not short-circuit, so all three captures are read and a missing
                    ' "01A" key throws here, to be caught below.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            Extranjeros = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap2
                            Extranjeros = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            Extranjeros = .Item("01A").Total / 2
                        End If
                        '----------------------Neto a pagar
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' With no capture of its own, 61 is computed, stored back as Cap1 and
                            ' marked Capturado, and InsertIncidencia records it under the worker's
                            ' key. Later passes then treat it as an entered value.
                            .Item("61").Total = Extranjeros - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        '--------------------------------------
                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 itself is reduced by CHEQ and written back, so after this call
                            ' Cap1 no longer holds the amount as originally entered.
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' Reads 61.Total, which the block above has just settled, so the two
                            ' blocks cannot be swapped.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                    '-------------------------------------------------
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For each concept, looks for its trimmed key inside the gPARAMS02.ConceptosIETU string.
    ''' </summary>
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cnIETU As CLS_CONCEPTO
            For Each cnIETU In mCONCEPTOS
                ' InStr returns the 1-based position or 0 when absent. It matches substrings, so a
                ' key "5" is found in a list that contains "50".
                Dim cad As Integer = InStr(gPARAMS02.ConceptosIETU, cnIETU.Clave.Trim)
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets up perceptions (type "P") that no earlier formula has filled, that is, whose Total is
    ''' still 0.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim CnTemporal As CLS_CONCEPTO
            For Each CnTemporal In mCONCEPTOS
                ' The Total = 0 filter leaves amounts already computed, such as 61 or 50,
                ' untouched. Uncaptured perceptions stay at 0 but still get Exento and Gravado
                ' reset.
                If CnTemporal.TipoConcepto.Trim.ToUpper = "P" And CnTemporal.Total = 0 Then
                    If CnTemporal.Capturado Then
                        ' A numeric capture used as a condition is True for any nonzero value, so
                        ' this picks the first nonzero of Cap1, Cap2, Cap3.
                        If CnTemporal.Cap1 Then
                            CnTemporal.Total = CnTemporal.Cap1
                        ElseIf CnTemporal.Cap2 Then
                            CnTemporal.Total = CnTemporal.Cap2
                        ElseIf CnTemporal.Cap3 Then
                            CnTemporal.Total = CnTemporal.Cap3
                        Else
                            CnTemporal.Total = 0
                        End If
                    End If
                    CnTemporal.Exento = 0
                    ' The whole Total is taxable only when ClaseCon is exactly "NORMAL", with no
                    ' trim or case change; any other class records nothing as taxable.
                    CnTemporal.Gravado = IIf(CnTemporal.ClaseCon = "NORMAL", CnTemporal.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a concept's taxable part (Total minus Exento) to one of three accumulator concepts
    ''' chosen by its Reglamento code. Other codes add nothing. Example: Reglamento 80, Total 1000,
    ''' Exento 300 adds 700 to PGR1. Because += keeps the accumulator's prior value, calling twice
    ''' for one concept counts it twice.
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
    ''' Sets up deductions (type "D"). Unlike perceptions, there is no Total = 0 filter, so captured
    ''' deductions are overwritten on every call. A captured value takes priority over any balance.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim CnTemporal As CLS_CONCEPTO
            For Each CnTemporal In mCONCEPTOS
                If CnTemporal.TipoConcepto.Trim.ToUpper = "D" Then
                    If CnTemporal.Capturado Then
                        If CnTemporal.Cap1 Then
                            CnTemporal.Total = CnTemporal.Cap1
                        ElseIf CnTemporal.Cap2 Then
                            CnTemporal.Total = CnTemporal.Cap2
                        ElseIf CnTemporal.Cap3 Then
                            CnTemporal.Total = CnTemporal.Cap3
                        Else
                            CnTemporal.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        ' Balances are applied only when the caller passes AplicaSaldos, the
                        ' deduction is not captured and it manages a balance. The calculation
                        ' itself is delegated, and Operacion is passed through to it.
                        If CnTemporal.IsManejaSaldo Then
                            ' Se verifica si debe de calcular el saldo o tomarlo de la tabla
                            ' dependiendo el tipo de operacion
                            MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(CnTemporal, mSALDOS, Operacion)

                        End If
                    End If
                    ' Deductions never carry exempt or taxable parts, so both are forced to zero
                    ' whatever the source of Total.
                    CnTemporal.Exento = 0

                    CnTemporal.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds this year's anniversary as a "day/month/year" string and parses it. The parse uses
    ''' the current culture, so it relies on a day-first date format.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        ' esta funcion fecha el ultimo aniverssario de ingreso del trabajador
        Dim strFecha As String, iDia As Integer, iMes As Integer
        Dim dtFecha As DateTime

        ' A 29 February hire date is moved to 28 February in a non-leap year, since that date
        ' would not parse.
        iMes = FechaIngreso.Month
        iDia = FechaIngreso.Day

        'Se verifica si viene la fecha de ingreso es un 29 de febrero
        If iMes = 2 And iDia = 29 Then
            'Si el año en que Ingreso el trabajador es Bisiesto entonces...
            'Se verifica que el año actual no sea bisiesto, para saber si se le convierte al 29 de febrero en 28
            If Date.IsLeapYear(System.DateTime.Now.Year) = False Then
                'se le resta un dia a la fecha de ingreso
                strFecha = (iDia - 1) & "/" & iMes & "/" & System.DateTime.Now.Year.ToString
            Else
                strFecha = iDia & "/" & iMes & "/" & System.DateTime.Now.Year.ToString
            End If
        Else
            strFecha = iDia & "/" & iMes & "/" & System.DateTime.Now.Year.ToString
        End If

        'esta linea de codigo devuelve la fecha de ultimo aniversario a partid del 2005 ejemplo 10/03/2005
        dtFecha = Convert.ToDateTime(strFecha)
        ' If this year's anniversary is a positive number of days behind now, it is returned.
        ' Otherwise the anniversary has not yet arrived and the previous year's is used. Example:
        ' hired 10/03, today 20/05 gives 10/03 of this year; today 01/02 gives 10/03 of last year.
        If CInt(DateDiff(DateInterval.Day, dtFecha, Date.Now)) > 0 Then

            fnUltimoAniversario = dtFecha
        Else
            'Se verifica si viene la fecha de alta es un 29 de febrero
            If iMes = 2 And iDia = 29 Then
                'Si el año anterior es bisiesto
                'Se verifica que el año actual no sea bisiesto, para saber si se le convierte al 29 de febrero en 28
                If Date.IsLeapYear(CType(System.DateTime.Now.Year - 1, Integer)) = False Then
                    'se le resta un dia a la fecha de ingreso
                    strFecha = (iDia - 1) & "/" & iMes & "/" & (System.DateTime.Now.Year - 1)
                Else
                    strFecha = iDia & "/" & iMes & "/" & (System.DateTime.Now.Year - 1)
                End If
            Else
                'Si el trabajador es de años anteriores y no es bisiesto
                strFecha = iDia & "/" & iMes & "/" & (System.DateTime.Now.Year - 1)
            End If
            dtFecha = Convert.ToDateTime(strFecha)
            fnUltimoAniversario = dtFecha
        End If

    End Function

End Class
