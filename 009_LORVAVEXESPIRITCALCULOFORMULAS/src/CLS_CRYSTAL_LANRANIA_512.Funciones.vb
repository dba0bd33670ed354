' Fills in the totals and taxable/exempt amounts of a worker's concepts for a period, and works
' out the latest anniversary of a hire date. The perception and deduction passes walk the shared
' concept collection and change each CLS_CONCEPTO in place. A captured concept takes the first
' non-zero of Cap1, Cap2 and Cap3. fnREGLAMENTO_IMPUESTOS adds one concept's non-exempt amount
' onto an accumulator concept, chosen by its Reglamento. The three Sub routines catch errors and
' show them in a message box, so a failure mid-loop leaves earlier concepts already updated.
Imports System.Windows.Forms
Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports MINETRA_LOGIC.CALCULO
Imports MINETRA_LOGIC.UI
Imports MINETRA_LOGIC.DATOS
Imports Espirit_INVERT
Partial Public Class CLS_CRYSTAL_LANRANIA_512 : Implements I_FORMULARIO

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        'ESTA METODO SE VA A UTILIZAR COMO APOYO EN LOS CALCULOS dE LOS IMPUESTOS... tanto anual... como mensual...
        'LO uniCO... QUE SE LLENA... ES EL TO GRAVADO... Y EL TO EXENTO... ES DECIR EN MANUALES.......NO LO TRABAJA

        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                '-----> Tomamos una percepcion < que no halla sido calculada anteriormente >...es decir la vamos a calcular
                If (mCONCEPTO.TipoConcepto.Trim().ToUpper() = "P") And (mCONCEPTO.Total = 0) Then
                    ' An uncaptured perception keeps Total 0 here, yet its Exento and Gravado are
                    ' still reset below; e.g. Cap1=0, Cap2=150, Cap3=90 gives Total 150.
                    If mCONCEPTO.Capturado Then
                        '-------> Se captura la primer capturada... o la primera con valores diferentes de cero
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
                    ' Gravado takes the whole Total only when ClaseCon is exactly "NORMAL" (no
                    ' trim or case folding); any other class ends with both Gravado and Exento at
                    ' zero.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reglamento 80, 86 and 79 feed PGR1, PGR2 and PGR3; any other value changes nothing. The
    ''' accumulator grows by Total minus Exento, e.g. Total 1000 with Exento 300 adds 700. Calling
    ''' this twice for the same concept adds the amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO_ASIMILABLE As CLS_CONCEPTO

            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTO_ASIMILABLE = mCONCEPTOS.Item("PGR1")
                    mCONCEPTO_ASIMILABLE.Total += mCONCEPTO.Total - mCONCEPTO.Exento

                Case 86
                    mCONCEPTO_ASIMILABLE = mCONCEPTOS.Item("PGR2")
                    mCONCEPTO_ASIMILABLE.Total += mCONCEPTO.Total - mCONCEPTO.Exento

                Case 79

                    mCONCEPTO_ASIMILABLE = mCONCEPTOS.Item("PGR3")
                    mCONCEPTO_ASIMILABLE.Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
            
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                ' Unlike perceptions, every "D" concept is processed whatever its current Total,
                ' so a captured deduction is reassigned on each pass.
                If mCONCEPTO.TipoConcepto.Trim().ToUpper() = "D" Then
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
                        ' Balance handling runs only for uncaptured deductions, and only when the
                        ' caller asks for it and the concept manages a balance; Operacion is
                        ' passed through unchanged.
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions always end with zero taxable and zero exempt amounts.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns this year's anniversary of FechaIngreso if it has arrived, otherwise last year's. A
    ''' 29 February hire date becomes 28 February in non-leap years. Example: hired 15/3, today
    ''' 10/3/2024, gives 15/3/2023.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim str As String = ""
        Dim DdatFecha As Date

        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        If mes = 2 And dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                str = (dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString
            Else
                str = dia & "/" & mes & "/" & Date.Now.Year.ToString
            End If
        Else
            str = dia & "/" & mes & "/" & Date.Now.Year.ToString
        End If

        ' The string is built day/month/year, so it is parsed with that exact pattern whatever the
        ' current culture.
        DdatFecha = Date.ParseExact(str, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' DdatFecha is midnight and Now carries the time, so on the anniversary itself the
        ' difference is zero whole days and this year's date is returned.
        If CInt(DateDiff(DateInterval.Day, DdatFecha, Date.Now)) >= 0 Then
            Return DdatFecha
        Else
            ' Rebuilds the date one year back, checking the leap year of that earlier year for a
            ' 29 February hire date.
            If mes = 2 And dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    str = (dia - 1) & "/" & mes & "/" & (Date.Now.Year - 1).ToString
                Else
                    str = dia & "/" & mes & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                str = dia & "/" & mes & "/" & (Date.Now.Year - 1).ToString
            End If
            Return Date.ParseExact(str, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If

    End Function

End Class
