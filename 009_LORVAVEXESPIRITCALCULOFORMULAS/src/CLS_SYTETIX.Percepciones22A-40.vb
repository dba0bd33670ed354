' Computes the perception concepts of a payroll or settlement run, one method per concept key.
' Each method reads and writes entries of the shared concept collection by key (Total, Cap1,
' Exento, Gravado) and, for a few of them, the annual accumulator collection. Several methods add
' their taxable or whole amount into the PGR1 or PGR2 totals with +=, so those totals depend on
' every contributor that runs before them. When Capturado is set, a captured amount usually takes
' precedence over the formula. Any exception is shown in a message box and swallowed, which can
' leave the concept partly updated.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.Office.Interop
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_SYTETIX : Implements I_FORMULARIO

#Region "CONCEPTOS FIJOS DE PERCEPCIONES "

    ''' <summary>
    ''' Settlement premium for concept 22A: it pays a fixed 350 spread over the period's days,
    ''' multiplied by DVIG + DICG + DPEND minus DAUS + DIPE + DIASS. A captured concept takes Cap1
    ''' unchanged. The whole amount is taxable.
    ''' </summary>
    Public Overridable Function p_22A_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mCONCEPTOS("22A")
                        Dim varDESCANSO_INCAPACIDAD As Double, varFALTAS As Double
                        varDESCANSO_INCAPACIDAD = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIASS").Total
                        varFALTAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + mCONCEPTOS("DPEND").Total
                        ' The result is not floored at zero here, unlike p_24_PremioProduccion. If
                        ' the excluded days exceed the counted ones, a negative amount can result.
                        varFALTAS = varFALTAS - varDESCANSO_INCAPACIDAD
                        '--------------------
                        If .Capturado Then
                            .Total = .Cap1
                        Else
                            ' Wrapping both the list and the position key in commas makes only
                            ' whole keys match. For example, ",0204," is not found inside
                            ' ",0204A,". Only category "S" workers with a listed position are
                            ' paid. For anyone else, Total keeps whatever value it already had.
                            If mTRABAJADOR.CategoriaFactor = "S" And InStr(",0319F,0204A,0204D,0202,0204C,1103,1104,0319B,0319C,0204B,0204B,", "," & mTRABAJADOR.ClavePuesto.Trim & ",") > 0 Then
                                ' Example: with 14 period days and 12 net days, the Total is 350 /
                                ' 14 * 12 = 300.
                                .Total = (350 / mPERIODO.Dias) * varFALTAS
                            End If
                        End If
                        '--------------------
                        .Exento = 0
                        ' Exento is zero, so Gravado always equals Total.
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_22A_PremioProduccion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays 24 per net day to category "S" or "C" workers, except in the period whose key is "3".
    ''' When the concept is captured, Cap1 is used as is.
    ''' </summary>
    Public Overridable Function p_24_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mCONCEPTOS("24")
                        Dim varDESCANSO_INCAPACIDAD As Double, varFALTAS As Double
                        ' Seven day-concepts are subtracted from DVIG. This is a wider set than
                        ' the one p_22A_PremioProduccion uses.
                        varDESCANSO_INCAPACIDAD = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIASS").Total + mCONCEPTOS("DDESC").Total + mCONCEPTOS("DIPE").Total
                        varFALTAS = mCONCEPTOS("DVIG").Total
                        varFALTAS = varFALTAS - varDESCANSO_INCAPACIDAD
                        ' Negative nets are clamped to zero. Example: DVIG 7 with 9 excluded days
                        ' gives 0, not -2. DVIG 7 with 2 excluded days gives 5, which pays 120.
                        varFALTAS = IIf(varFALTAS < 0, 0, varFALTAS)
                        '----
                        If .Capturado Then
                            .Total = .Cap1
                        Else
                            If mTRABAJADOR.CategoriaFactor = "S" Or mTRABAJADOR.CategoriaFactor = "C" Then
                                If mPERIODO.Clave.Trim <> "3" Then
                                    .Total = 24 * varFALTAS
                                End If
                            End If
                        End If
                        '--------------------
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_PremioProduccion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 27 only takes a captured amount: the first nonzero of Cap1, Cap2 and Cap3. If the
    ''' concept is not captured, Total is left as it is. Either way, the amount is fully taxable.
    ''' </summary>
    Public Function p_27_Intereses(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("27")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        ' A captured concept whose three capture fields are all zero is reset to
                        ' zero instead of keeping a previous Total.
                        .Total = 0
                    End If
                End If
                '--------------------
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_Intereses : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule as concept 27, applied to concept 29. Total is untouched
    ''' when nothing is captured, and the amount is all taxable.
    ''' </summary>
    Public Function p_29_OtrasPercep(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("29")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                '--------------------
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OtrasPercep : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus for concept 30 and splits it into exempt and taxable parts. It
    ''' also records the exempt part in EX30 and adds the taxable part to PGR2.
    ''' </summary>
    Public Function p_30_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '-------- CALCULO DEL MONTO ----------------
            If mCONCEPTOS("30").Capturado Then
                ' Cap1 is read as a number of days and turned into money with the daily salary.
                ' Cap2, by contrast, is already an amount.
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' Without capture, Cap1 is still used as days. So the day count must already be in
                ' Cap1 before this runs.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            '--------------CALCULO DEL EXCENTO--------------
            Dim mExento As Double
            ' The yearly exemption ceiling is 30 daily units, either UMA or minimum wage depending
            ' on the concept's Exento_UMA flag.
            mExento = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Exemption already taken this year through EX30 is subtracted, and the remainder is
            ' floored at zero. Example: a UMA of 100 gives 3000; with 1000 already used, 2000
            ' remains.
            mExento = mExento - mANUALES("EX30").AcumuladoAnual
            mExento = IIf(mExento < 0, 0, mExento)
            ' Continuing the example, a Total of 5000 gives EX30 = 2000, Exento = 2000 and Gravado
            ' = 3000. PGR2 grows by 3000.
            If mCONCEPTOS("30").Total > mExento Then
                mCONCEPTOS("EX30").Total = mExento
                ' PGR2 is accumulated with +=. Running this method twice in one calculation would
                ' add the taxable part twice.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mExento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' When the whole bonus fits under the remaining exemption, it is all exempt. PGR2
                ' then grows by zero.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Settlement variant of the bonus for concept 30. Without capture, it prorates the yearly
    ''' bonus days by the days worked in the termination year, less certain absences, and then
    ''' applies the same 30-unit exemption. Unlike p_30_Aguinaldo, it does not add anything to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADOR = mTRABAJADOR
                Dim AguinaldoDiario As Double, Dias As Integer, Total As Double
                '-------- CALCULO DEL MONTO ----------------
                If mCONCEPTOS("30").Capturado Then
                    If mCONCEPTOS("30").Cap1 <> 0 Then
                        ' Here a captured Cap1 is an amount, not days. This differs from
                        ' p_30_Aguinaldo, where Cap1 is multiplied by the daily salary.
                        mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1
                    ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                        mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                    Else
                        mCONCEPTOS("30").Total = 0
                    End If
                Else
                    Dim xIngreso As DateTime
                    ' The start year is the year of the termination date. "01/01" reads the same
                    ' whether the culture puts the day or the month first. A hire date later in that
                    ' year replaces it.
                    xIngreso = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    ' Example: a hire date inside the termination year moves the start forward to
                    ' that hire date.
                    If mFINIQUITO.FechaIngreso >= xIngreso Then xIngreso = mFINIQUITO.FechaIngreso
                    '--------------
                    Dim mExpr As String, mAUSENTISMOS As DataTable
                    ' Every absence row in the range whose type is F, P, X or S counts as one day
                    ' off. Rows are counted, not summed.
                    mAUSENTISMOS = mTrab.GetAusentismos()
                    Dim mIncapacidad As Integer = 0
                    If Not mAUSENTISMOS Is Nothing Then
                        ' DataTable.Select expects date literals between # signs in month/day/year
                        ' order. That is why both dates are formatted MM/dd/yyyy regardless of
                        ' culture.
                        mExpr = "(fecha_ausentismo>=#" & Format(xIngreso, "MM/dd/yyyy") & "#)" & _
                                " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        mIncapacidad = CInt(mAUSENTISMOS.Select(mExpr).Length)
                    End If
                    ' Both ends of the range are counted, hence the + 1. Example: a 181-day span
                    ' with 3 matching absence rows gives 178 days worked.
                    Dim mDiasTrabajados As Integer = (CInt(DateAndTime.DateDiff(DateInterval.Day, xIngreso, mFINIQUITO.FechaBaja) + 1) - mIncapacidad)
                    '--------------
                    AguinaldoDiario = mTrab.PrestacionAguinaldo / 365
                    Dias = mDiasTrabajados
                    Total = AguinaldoDiario * Dias * mTrab.SueldoDiario
                    ' Cap1 keeps the prorated bonus days, so the day figure stays available
                    ' alongside the amount.
                    mCONCEPTOS("30").Cap1 = AguinaldoDiario * Dias
                    mCONCEPTOS("30").Total = Total
                End If
                '--------------CALCULO DEL EXCENTO--------------
                Dim ANUAL_30 As Double
                ' Same yearly ceiling as p_30_Aguinaldo: 30 UMA or minimum-wage days, less the
                ' EX30 already accumulated this year, floored at zero.
                ANUAL_30 = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ANUAL_30 = ANUAL_30 - mANUALES("EX30").AcumuladoAnual
                ANUAL_30 = IIf(ANUAL_30 < 0, 0, ANUAL_30)
                ' Because the ceiling is floored at zero, these three branches cover every case.
                ' Above a positive ceiling, only the ceiling is exempt. At or below it, everything
                ' is exempt. With no ceiling left, nothing is exempt.
                If mCONCEPTOS("30").Total > ANUAL_30 And ANUAL_30 > 0 Then
                    mCONCEPTOS("EX30").Total = ANUAL_30
                    mCONCEPTOS("30").Exento = ANUAL_30
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                ElseIf mCONCEPTOS("30").Total <= ANUAL_30 And ANUAL_30 > 0 Then
                    mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                ElseIf ANUAL_30 = 0 Then
                    ' With the exemption used up, the whole Total becomes taxable.
                    mCONCEPTOS("EX30").Total = 0
                    mCONCEPTOS("30").Exento = 0
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment for concept 31, taken from the first nonzero captured field. Its
    ''' exemption is 15 UMA or minimum-wage days. The exempt part goes to EX31 and the taxable part
    ''' is added to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' [STEP] records how far the method got, so the error message shows where the exception
        ' arose.
        Dim [STEP] As String
        Try
            [STEP] = "1"
            With mCONCEPTOS
                [STEP] = "2"
                If mCONCEPTOS("31").Capturado Then
                    If mCONCEPTOS("31").Cap1 <> 0 Then
                        mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap1
                    ElseIf mCONCEPTOS("31").Cap2 <> 0 Then
                        mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap2
                    ElseIf mCONCEPTOS("31").Cap3 <> 0 Then
                        mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap3
                    Else
                        mCONCEPTOS("31").Total = 0
                    End If
                End If
                [STEP] = "3"
                Dim MONTO_30 As Double
                ' Unlike the bonus, this ceiling is not reduced by any annual accumulator. The
                ' full 15 units apply on every call.
                MONTO_30 = IIf(mCONCEPTOS("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                [STEP] = "4"
                ' Example: a UMA of 100 gives a ceiling of 1500. A Total of 4000 gives EX31 = 1500
                ' and Gravado = 2500, and PGR2 grows by 2500.
                If mCONCEPTOS("31").Total > MONTO_30 Then
                    mCONCEPTOS("EX31").Total = MONTO_30
                    mCONCEPTOS("PGR2").Total += mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                    [STEP] = "5"
                    mCONCEPTOS("31").Exento = MONTO_30
                    mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
                    [STEP] = "6"
                Else
                    mCONCEPTOS("EX31").Total = mCONCEPTOS("31").Total
                    mCONCEPTOS("PGR2").Total += mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                    [STEP] = "7"
                    mCONCEPTOS("31").Exento = mCONCEPTOS("31").Total
                    mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
                    [STEP] = "8"
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() " & [STEP] & " : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Profit-sharing compensation for concept 31A. It is entirely taxable, and the whole Total is
    ''' added to PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("31A").Capturado Then
                    If mCONCEPTOS("31A").Cap3 <> 0 Then
                        mCONCEPTOS("31A").Total = mCONCEPTOS("31A").Cap3
                    Else
                        ' Without Cap3, the amount is Cap1 * Cap2. Example: 10 * 150 = 1500.
                        mCONCEPTOS("31A").Total = mCONCEPTOS("31A").Cap1 * mCONCEPTOS("31A").Cap2
                    End If
                End If
                '-----------------------------------
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("31A").Total
                ' If the concept is not captured, the existing Total is still added to PGR2 and
                ' marked as taxable.
                mCONCEPTOS("31A").Exento = 0
                mCONCEPTOS("31A").Gravado = mCONCEPTOS("31A").Total - mCONCEPTOS("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Profit-sharing guarantee for concept 31B. It ignores Capturado and takes the first nonzero
    ''' of Cap1, Cap2 and Cap3. The amount goes to PGR1 rather than PGR2.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '-------- CALCULO DEL MONTO ----------------
                If mCONCEPTOS("31B").Cap1 <> 0 Then
                    ' If all three fields are zero, Total keeps its previous value, and that value
                    ' is what gets added to PGR1.
                    mCONCEPTOS("31B").Total = mCONCEPTOS("31B").Cap1
                ElseIf mCONCEPTOS("31B").Cap2 <> 0 Then
                    mCONCEPTOS("31B").Total = mCONCEPTOS("31B").Cap2
                ElseIf mCONCEPTOS("31B").Cap3 <> 0 Then
                    mCONCEPTOS("31B").Total = mCONCEPTOS("31B").Cap3
                End If
                '-----------------------------------
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("31B").Total
                ' The amount is all taxable.
                mCONCEPTOS("31B").Exento = 0
                mCONCEPTOS("31B").Gravado = mCONCEPTOS("31B").Total - mCONCEPTOS("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Severance for concept 32. When captured, Cap1 holds days that are multiplied by the daily
    ''' salary. Otherwise the first nonzero settlement figure is used. Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS("32")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Order of precedence: a fixed seniority amount, then months, then indemnity
                    ' days, then seniority days. Cap1 always ends up holding the equivalent days.
                    ' If all four are zero, the concept is left untouched.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Each month counts as 30 days. Example: 3 months is 90 days, which at a
                        ' daily salary of 300 gives 27000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gratuity for concept 32A. When captured, it follows the same rule as severance. Otherwise it
    ''' multiplies the settlement's seniority days by the worker's Antiguedad and pays that many
    ''' days of salary.
    ''' </summary>
    Public Function p_32A_Gratificacion20(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS("32A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Dividing by 365 and then multiplying by 365 cancels out. Cap1 is
                    ' AntiguedadDias * Antiguedad; for example, 20 * 5 = 100 days.
                    mCONCEPTOS("32A").Cap1 = ((mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365))
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_Gratificacion20 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement gratuity for concept 32B, taken only from captured data with Cap1 as days of
    ''' salary. Without capture, the concept is untouched. No exempt, taxable or PGR2 update happens
    ''' here.
    ''' </summary>
    Public Function p_32B_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS("32B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GratificacionRetiro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Seniority premium for concept 33. The daily base is the worker's salary, capped at twice the
    ''' UMA or minimum wage according to AplicaUma. It is then multiplied by the premium days and,
    ''' when not captured, by Antiguedad as well.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS("33")
                Dim UMA_VSM As Double
                ' AplicaUma is compared against the string "SI". The bonus and profit-sharing
                ' methods use the boolean Exento_UMA instead.
                UMA_VSM = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '--------- CALCULO DEL MONTO ------------------
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: with a unit of 100, a daily salary of 300 exceeds 200, so 200
                        ' is used as the base.
                        If mTRABAJADOR.SueldoDiario > UMA_VSM * 2 Then
                            .Total = .Cap1 * (UMA_VSM * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Continuing the example with 12 premium days and Antiguedad 5, the Total is
                    ' 200 * 12 * 5 = 12000. Cap1 stores the premium days in both branches.
                    If mTRABAJADOR.SueldoDiario > UMA_VSM * 2 Then
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = (UMA_VSM * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
                '--------------------------------------------
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Variant for concept 32B in which Cap1 and Cap2 are already amounts. The result is added to
    ''' PGR2 and made fully taxable. Unlike p_32B_GratificacionRetiro, this variant never multiplies
    ''' by the daily salary.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                ' The Total is added even when the concept is not captured, so whatever Total was
                ' already set reaches PGR2.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality premium for concept 40. Workers listed in Trab_p_punt, a comma-delimited list,
    ''' leave the method immediately, skipping the Exento and Gravado step. A SUNE total of zero or
    ''' less, payroll type 4 or 5, or a salary at or below the minimum wage keeps the current Total.
    ''' After any of these checks, only category "C" workers get an amount calculated.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim varFALTABAS As Double
                    ' Absence days of the six listed types are valued at the daily salary and
                    ' subtracted from the regular pay.
                    varFALTABAS = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIASS").Total
                    Dim varFALTABAS_MONTO As Double
                    varFALTABAS_MONTO = .SueldoDiario * varFALTABAS
                    Dim varSUELDO_REGULAR As Double
                    ' Regular pay is the sum of concepts 01, 05, 20 and 06B. Those concepts must
                    ' already be calculated before this method runs.
                    varSUELDO_REGULAR = mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total + mCONCEPTOS("06B").Total
                    varSUELDO_REGULAR = varSUELDO_REGULAR - varFALTABAS_MONTO
                    '----------------------------------
                    If mCONCEPTOS("40").Capturado Then
                        ' A captured Cap1 is taken as the amount and jumps straight to the
                        ' exempt/taxable step, bypassing every rule below.
                        mCONCEPTOS("40").Total = mCONCEPTOS("40").Cap1
                        GoTo 1000 'QUITABA LO QUE SIGUE
                    End If
                    '------ no se paga si no falto NINGUN DIA -----------------
                    If InStr(gPARAMS02.Trab_p_punt, "," & .Clave.Trim & ",") <> 0 Then Exit Function
                    '----- no se paga si nada mas tiene la PROPINA -------------
                    If mCONCEPTOS("SUNE").Total <= 0 Then GoTo 1000
                    '------ EMPLEADOS NOMINA 4 Y 5 NUNCA SE LE PAGA ----------------
                    If .ClaveTipoNomina.Trim = "4" Or .ClaveTipoNomina.Trim = "5" Then GoTo 1000
                    '------------------------------------------------------
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then GoTo 1000
                    ' The checks above jump to label 1000, so Total keeps whatever value it
                    ' already had. The Trab_p_punt check only matches if the parameter string has
                    ' commas around every key.
                    Dim UMA_VSM As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    '------------------------------------------------------
                    If .CategoriaFactor = "C" Then
                        ' A fixed amount PremioPuntualidadCc takes precedence over the rate
                        ' PremioPuntualidadCp. Workers of other categories keep their current
                        ' Total.
                        If gPARAMS02.PremioPuntualidadCc <> 0 Then
                            mCONCEPTOS("40").Total = gPARAMS02.PremioPuntualidadCc
                        Else
                            If gPARAMS02.PremioPuntualidadCp <> 0 Then
                                ' Example: regular pay of 3000 less one absence day at 200 leaves
                                ' 2800. At a rate of 0.1, the premium is 280.
                                mCONCEPTOS("40").Total = varSUELDO_REGULAR * gPARAMS02.PremioPuntualidadCp
                            Else
                                GoTo 1000
                            End If
                        End If
                    End If
1000:               '---------------------
                    ' Reached by every path except the Trab_p_punt exit. The premium is entirely
                    ' taxable.
                    mCONCEPTOS("40").Exento = 0
                    mCONCEPTOS("40").Gravado = mCONCEPTOS("40").Total - mCONCEPTOS("40").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
