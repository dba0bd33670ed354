' Works out one payroll run's percepción amounts for a single worker: other pay items, aguinaldo,
' PTU, punctuality and attendance premiums, and the fondo de ahorro concepts. Each method reads
' its concept from mCONCEPTOS and sets Total, either from captured values (Cap1, then Cap2, then
' Cap3) or from a formula. It then splits Total into Exento and Gravado. Many methods add into
' running sums that several methods share (PGR1, PGR2, PGR3, EXEN) with +=, so each should run
' only once per calculation. Several formulas read concepts that other code fills in first, such
' as DVIG, DVAC, 54 and 71. Exceptions are caught and only shown in a message box, so a failing
' method leaves its concept partly written and the run goes on.
#Region "Imports"

Imports LORVAVEX.ESPIRIT.CONSTANTES
Imports LORVAVEX.ESPIRIT.GLOBALES

#End Region

Partial Public Class CLS_JALSARA
    Implements I_FORMULARIO

#Region " PERCEPCIONES "


    'ayudas_varias
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' A period whose Categoria starts with "S" counts as 7 days and any other as 15,
                ' so Cap1 is read as the amount for a whole period and is then prorated by the
                ' days in force.
                Dim diasSemana As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15) 'validamos si el periodo es semanal o quincenal

                If .Item("23").Capturado = True Then
                    If .Item("23").Cap1 <> 0 Then
                        ' Only a captured, nonzero Cap1 is prorated; DVIG must already hold its
                        ' total for the period. Example: weekly period, Cap1 = 700, DVIG = 6 gives
                        ' 700 / 7 × 6 = 600. Otherwise Total keeps whatever it already held, and
                        ' that value still goes into PGR1 below.
                        .Item("23").Total = (.Item("23").Cap1 / diasSemana) * .Item("DVIG").Total
                    End If
                End If

                ' PGR1 is a running sum that several methods in this file share; with += a second
                ' call in the same calculation would count the amount twice.
                .Item("PGR1").Total += .Item("23").Total

                ' The whole amount is taxable: with Exento at zero, Gravado equals Total.
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function


    'retiros visa
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                'LIDER DE SERVICIO

                If .Item("24").Cap1 <> 0 Then 'YA ESTA PRELOADEADO DE ACUERDO A LAS FECHAS DEL PAGO SEMANAL
                    ' The first nonzero of Cap1, Cap2, Cap3 becomes Total as a fixed amount, and
                    ' the Capturado flag is not checked. If all three are zero, Total keeps its
                    ' earlier value.
                    .Item("24").Total = .Item("24").Cap1 'adregir aqui si efectuaron solo los dias laborables  
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                ' Like concept 23, the amount goes whole into PGR1 and is fully taxable.
                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function


    'retiro visa lider calidad
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                'LIDER DE CALIDAD

                If .Item("24A").Cap1 <> 0 Then 'YA ESTA PRELOADEADO DE ACUERDO A LAS FECHAS DEL PAGO SEMANAL adregir aqui si efectuaron solo los dias laborables  
                    ' Same selection as concept 24: the first nonzero capture wins, with no
                    ' Capturado check.
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If

                .Item("PGR1").Total += .Item("24A").Total

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    'ayuda renta vacaciones
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                'AYUDA RENTA
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                ' Concept 27 is handled exactly like 24 and 24A: a fixed amount, all taxable,
                ' added to PGR1.
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function


    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                'Ayuda Uniformes, Recap.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                ' Concept 29 follows the same pattern; with Exento set to zero on the next lines,
                ' the full Total counts as Gravado as well as entering PGR1.
                .Item("PGR1").Total += .Item("29").Total 'INCLUYENDO

                .Item("29").Exento = 0  'y SE DEJA EXENTO POR TAL MOTIVO DE NO SER GRAVABLE
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overridable, so a derived formula class can replace it. When captured, Cap1 is a number of
    ''' aguinaldo days paid at SueldoDiario, and Cap2 a fixed amount. When not captured, Cap1 is
    ''' still read as days. Example: Cap1 = 15 with SueldoDiario = 300 gives 4500.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'aguinaldo
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0.0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            'salario minimo general x 30 veces/ UMA
            'calcula la exencioon maxima
            Dim exencion30 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' The cap is thirty times GetSalarioMinimo_, less what EX30 has already exempted this
            ' year, so aguinaldo paid over several runs shares one yearly cap. Example: 200 × 30 =
            ' 6000, minus 1000 already exempt, leaves 5000; a negative result becomes 0 on the
            ' next line.
            exencion30 = (exencion30 - mANUALES.Item("EX30").AcumuladoAnual)
            've si no tiene para exentar
            exencion30 = IIf(exencion30 < 0.0, 0, exencion30)

            'aguinaldo
            If mCONCEPTOS.Item("30").Total > exencion30 Then
                ' Total above the cap: 7000 against 5000 gives EX30 = 5000, adds 2000 to PGR2, and
                ' sets Exento 5000 and Gravado 2000. PGR2 collects only the taxable aguinaldo.
                mCONCEPTOS.Item("EX30").Total = exencion30
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = exencion30
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' A Total within the remaining cap is wholly exempt, so PGR2 grows by zero and
                ' Gravado is zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    'aguinaldo
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' Unlike p_30_AGUINALDO_, a captured Cap1 here is an amount, not days. Without a capture,
        ' the aguinaldo is prorated over the days worked in the year of FechaBaja.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("30").Capturado = True Then
                        If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                        ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                        Else
                            mCONCEPTOS.Item("30").Total = 0.0
                        End If
                    Else

                        'si inicio el año se acumulo el aguinaldo desde el primero de enero
                        Dim fechaInicioCalculoAguinaldo As Date = CDate("01/01/" & .FechaBaja.Year.ToString) 'trabajo desde primero de enero

                        'si no termino el año fue renunciando, se le paga aguinaldo proporcional
                        If .FechaIngreso >= fechaInicioCalculoAguinaldo Then
                            ' Counting starts on January 1 of FechaBaja's year, or on FechaIngreso
                            ' if the worker joined on or after that day.
                            fechaInicioCalculoAguinaldo = .FechaIngreso
                        End If

                        Dim dt As DataTable = .GetAusentismos
                        Dim dvFaltas As Integer
                        If Not dt Is Nothing Then
                            ' Counts absences of type F, P, X or S from the start date to
                            ' FechaBaja inclusive. Dates are written as MM/dd/yyyy between #
                            ' signs, the form a DataTable expression reads as a date literal. With
                            ' no absence table, the count stays at its default of 0.
                            Dim sWhere As String = "(fecha_ausentismo>=#" & Format(fechaInicioCalculoAguinaldo, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            dvFaltas = dt.Select(sWhere).Length
                        End If

                        ' DateDiff gives the days between the two dates without the first one.
                        ' Absences are taken off, and the +1 below makes the range inclusive.
                        Dim difDid As Integer = DateDiff(DateInterval.Day, fechaInicioCalculoAguinaldo, .FechaBaja)
                        difDid = difDid - dvFaltas
                        ' A FechaBaja before the start date means nothing has been earned, so the
                        ' day count becomes zero.
                        If .FechaBaja >= fechaInicioCalculoAguinaldo Then  'si trabajo mas de un año
                            difDid = difDid + 1  'el proceso considera que el trabajador labora completos los años pasados, 
                        Else
                            difDid = 0  'si ingreso este año y no trabajo todavia 365 dias
                        End If

                        ' PrestacionAguinaldo is spread evenly over 365 days. Example: 15 days of
                        ' prestación, start January 1, FechaBaja March 31 of a non-leap year, 5
                        ' absences: 89 − 5 + 1 = 85 days. 15 / 365 × 85 ≈ 3.49 days, and ×
                        ' SueldoDiario 300 ≈ 1047.95.
                        Dim diaAguinaldo As Double = .PrestacionAguinaldo / 365
                        Dim difDia As Integer = difDid
                        Dim TotalAguinaldo As Double = diaAguinaldo * difDia * .SueldoDiario

                        ' Cap1 is overwritten with the earned aguinaldo days, and Total gets their
                        ' money value.
                        mCONCEPTOS.Item("30").Cap1 = diaAguinaldo * difDia
                        mCONCEPTOS.Item("30").Total = TotalAguinaldo
                    End If

                    'salario minimo general x 30 veces/ UMA
                    'calcula la exencioon maxima
                    Dim exencion30 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                    ' From here the exemption, its yearly reduction by EX30's accumulated amount,
                    ' and the split into EX30, PGR2, Exento and Gravado work exactly as in
                    ' p_30_AGUINALDO_.
                    exencion30 = (exencion30 - mANUALES.Item("EX30").AcumuladoAnual)
                    've si no tiene para exentar
                    exencion30 = IIf(exencion30 < 0.0, 0, exencion30)

                    If mCONCEPTOS.Item("30").Total > exencion30 Then
                        mCONCEPTOS.Item("EX30").Total = exencion30
                        mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                        mCONCEPTOS.Item("30").Exento = exencion30
                        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                    Else
                        mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                        mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)

                        mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                        mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function


    'Participación en las Utilidades (PTU)
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        'VALIDA Y DETERMINA EL TOTAL 
                        If .Item("31").Capturado = True Then
                            ' A captured PTU takes the first nonzero of Cap1, Cap2, Cap3, or zero;
                            ' when not captured, Total keeps its earlier value.
                            If .Item("31").Cap1 <> 0 Then
                                .Item("31").Total = .Item("31").Cap1
                            ElseIf .Item("31").Cap2 <> 0 Then
                                .Item("31").Total = .Item("31").Cap2
                            ElseIf .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0.0
                            End If
                        End If

                        'VALIDA EL TOPE DE LA EXENCION
                        Dim ExentarMaxima As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        'aplica la exencion

                        If .Item("31").Total > ExentarMaxima Then
                            ' The PTU cap is fifteen times GetSalarioMinimo_, and unlike the
                            ' aguinaldo cap it is not reduced by any yearly accumulation. Example:
                            ' 200 × 15 = 3000, so a PTU of 5000 gives EX31 = 3000, Exento 3000,
                            ' and 2000 added to PGR3 as Gravado.
                            .Item("EX31").Total = ExentarMaxima
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                            .Item("31").Exento = ExentarMaxima
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                        Else
                            ' A PTU at or under the cap is fully exempt and adds nothing to PGR3.
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)

                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    'COMPENSACION PTU
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                'VALIDA Y DETERMINA EL TOTAL 
                If .Item("31A").Cap1 <> 0 Then
                    ' Unlike the PTU itself, this concept gets no exemption: it is resolved like
                    ' concept 24, added whole to PGR1 and fully taxable.
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function


    'GARANTIA PTU
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                'VALIDA Y DETERMINA EL TOTAL 
                If .Item("31B").Cap1 <> 0 Then
                    ' Same rule as 31A: first nonzero capture, whole amount into PGR1, nothing
                    ' exempt.
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If

                .Item("PGR1").Total += .Item("31B").Total

                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function


    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                ' Only sets Total, from Cap1, when the concept is captured. Exento, Gravado and
                ' every running sum are left untouched, and without a capture Total keeps its
                ' earlier value.
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"


    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim COp40 As CLS_CONCEPTO = .Item("40")
                With mTRABAJADOR
                    If COp40.Capturado = True Then
                        If COp40.Cap1 <> 0 Then
                            COp40.Total = COp40.Cap1
                        ElseIf COp40.Cap2 <> 0 Then
                            COp40.Total = COp40.Cap2
                        ElseIf COp40.Cap3 <> 0 Then
                            COp40.Total = COp40.Cap3
                        Else
                            COp40.Total = 0.0
                        End If
                    Else
                        Dim cPORCENTAJEpp As Double = 0
                        COp40.Total = 0.0
                        ' The worker's row in gdtDATOsEXTRAS is found by trimmed Clave, with
                        ' single quotes doubled so the key stays a valid string literal in the
                        ' Select expression. Only the first matching row is used.
                        Dim filtro As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & .Clave.Trim().Replace("'", "''") & "'")
                        If filtro.Length > 0 Then
                            cPORCENTAJEpp = IIf(IsDBNull(filtro(0).Item("p_puntualidad")) = False, filtro(0).Item("p_puntualidad"), 0)
                            ' p_puntualidad is a per-day amount paid over days in force plus
                            ' vacation days; a null value or no matching row gives zero. Example:
                            ' 25 × (6 + 1) = 175.
                            cPORCENTAJEpp = cPORCENTAJEpp * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total)  'se dejo de ocupar el valor de la unidad obtenida
                        End If

                        COp40.Total = cPORCENTAJEpp
                    End If
                End With

                ' The premium is fully taxable, and this method does not add it to PGR1.
                COp40.Exento = 0
                COp40.Gravado = COp40.Total - COp40.Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                Dim COp41 As CLS_CONCEPTO = .Item("41")
                With mTRABAJADOR
                    If COp41.Capturado = True Then
                        If COp41.Cap1 <> 0 Then
                            COp41.Total = COp41.Cap1
                        ElseIf COp41.Cap2 <> 0 Then
                            COp41.Total = COp41.Cap2
                        ElseIf COp41.Cap3 <> 0 Then
                            COp41.Total = COp41.Cap3
                        Else
                            COp41.Total = 0.0
                        End If
                    Else
                        Dim cPORCENTAJEpp As Double = 0
                        COp41.Total = 0.0
                        Dim filtro As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & .Clave.Trim().Replace("'", "''") & "'")
                        If filtro.Length > 0 Then
                            ' Same lookup and formula as the punctuality premium, but reading
                            ' p_asistencia; a null value or no row gives zero.
                            cPORCENTAJEpp = IIf(IsDBNull(filtro(0).Item("p_asistencia")) = False, filtro(0).Item("p_asistencia"), 0)
                            cPORCENTAJEpp = cPORCENTAJEpp * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total)  'se dejo de ocupar el valor de la unidad obtenida
                        End If
                        COp41.Total = cPORCENTAJEpp
                    End If
                End With

                COp41.Exento = 0
                COp41.Gravado = COp41.Total - COp41.Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        'TOTAL Y APLICA LA EXENCION

                        If mCONCEPTOS.Item("42").Capturado = True Then

                            ' A captured fondo de ahorro uses only Cap1 (else zero). This branch
                            ' leaves EX42, EXEN, Exento and Gravado as they were.
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            Else
                                mCONCEPTOS.Item("42").Total = 0.0
                            End If

                        Else

                            'calcula el monto total
                            '15 días del salario minimo general, bimestrales 
                            Dim diasGenerales As Double = (CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13)   '10% 
                            ' The two 30.4166 factors cancel, so the cap works out to
                            ' GetSalarioMinimo_ × 1.3 × Dias; with 200 and 15 days that is 3900.
                            diasGenerales = diasGenerales / 30.4166 * mPERIODO.Dias 'se proporciona a los dias del periodo 

                            ' maxDias is an Integer, so a fractional Dias is rounded to a whole
                            ' number before it is used to spread the cap.
                            Dim maxDias As Integer = mPERIODO.Dias  ' en quincena 15.2083 en semana 7
                            ' Days in force plus vacation days are the paid days; they are also
                            ' held as a whole number.
                            Dim cantidadDiasPagar As Integer = .Item("DVIG").Total + .Item("DVAC").Total

                            'maximo diasGenerales (15 para q), se pagara proporcionalmente mas adelante
                            Dim cPORCENTAJE, ToTal As Double
                            ' The rate depends on the first letter of the trimmed TipoTrabajador:
                            ' "S" picks FondoAhorroSp, anything else FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                cPORCENTAJE = gPARAMS02.FondoAhorroSp
                            Else
                                cPORCENTAJE = gPARAMS02.FondoAhorroCp
                            End If

                            ' Example: wage 500, 15 days, rate 0.13 gives 975, which is under the
                            ' cap and is kept. Wage 3000 gives 5850, which is over 3900, so
                            ' 3900 / 15 × 15 = 3900 is paid. With only 7 paid days it would
                            ' be 1820.
                            ToTal = (mTRABAJADOR.SueldoDiario * cantidadDiasPagar) * cPORCENTAJE

                            ' Both branches give a per-day amount times the paid days. Within the
                            ' cap it is the worker's own rate on SueldoDiario; above it, the cap
                            ' is spread evenly over maxDias.
                            If ToTal <= diasGenerales Then
                                ToTal = (mTRABAJADOR.SueldoDiario * cPORCENTAJE) * cantidadDiasPagar
                            Else
                                ToTal = (diasGenerales / maxDias) * cantidadDiasPagar
                            End If

                            .Item("42").Total = ToTal

                            'APLICA EXCENCION
                            .Item("EX42").Total = .Item("42").Total

                            ' The fondo is fully exempt. EX42 equals Total, the same amount is
                            ' added to the shared EXEN running sum, and Gravado ends at zero.
                            .Item("EXEN").Total += .Item("EX42").Total
                            .Item("42").Exento = .Item("EX42").Total

                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' INTERESES FONDO_AHORRO
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Fondo interest takes the first nonzero capture (or zero) when captured and otherwise
            ' keeps Total. Exento and Gravado are set to zero in both cases.
            With mCONCEPTOS.Item("42A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' DEVOLUCION FONDO DE AHORRO AL TRABJADOR
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same capture rule as 42A; Exento and Gravado are zeroed whether or not the concept
            ' was captured.
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' DEVOLUCION_FONDO_DE_AHORRO AL_EMPRESA
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same capture rule as concept 44, but Exento and Gravado are not changed here.
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' When captured, Total is the first nonzero capture or zero. Otherwise Total is
            ' concept 54's yearly accumulated amount less half of concept 71's current Total, so
            ' 71 must be computed earlier in the run. Example: 12000 − 4000 / 2 = 10000.
            With mCONCEPTOS.Item("43")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0.0
                    End If
                Else
                    'calculo DE DE LA DEVOLUCION
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region

End Class
