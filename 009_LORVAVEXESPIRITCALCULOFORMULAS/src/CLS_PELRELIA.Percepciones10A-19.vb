' Computes payroll concepts 10A through 19 for one worker, each writing Total, Exento and Gravado
' on its own entry in the shared concept collection from that entry's capture fields (Capturado,
' Cap1 to Cap3) and the worker's SueldoDiario. Many routines also add their Total to the PGR1
' entry, and some add their exempt part to EX or EXEN entries, so each routine must run once per
' calculation or those sums double. Exempt caps come from the daily UMA or the minimum wage in
' gPARAMS02, times 5, 10 or a day count. p_10C reads the Exento already set on concepts 10, 17 and
' 18, so it depends on running after them. Every routine shows errors in a message box and carries
' on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Returns a five-slot array instead of writing concepts: slot 0 is double pay for Dias, 1 the
    ''' part exempt now, 2 the taxed part, and 3 the exempt amount accumulated including AcumEx;
    ''' mPERIODO and MontoAnterior are not read.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            ' Slots start at 0, so slots no branch assigns come back as zero.
            Dim lREGRESA(0 To 4) As Double
            Dim LIMITE As Double
            ' With Dias zero or negative, an all-zero array is returned.
            If Dias > 0 Then
                ' IIf evaluates both arms and returns Object, hence CDbl. Example: reference 100
                ' and nExentos 1 give LIMITE 500.
                LIMITE = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                ' Example: daily salary 500 and 2 days give 2000.
                lREGRESA(0) = mTRAB.SueldoDiario * 2 * Dias
                ' At or below the minimum wage the whole amount is exempt and slot 2 stays 0; note
                ' the test uses the minimum wage even when the limit uses UMA.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    lREGRESA(1) = lREGRESA(0)
                    lREGRESA(3) = lREGRESA(0)
                ElseIf lREGRESA(0) / 2 <= LIMITE Then
                    lREGRESA(1) = lREGRESA(0) / 2
                    lREGRESA(2) = lREGRESA(0) / 2
                    lREGRESA(3) = lREGRESA(0) / 2
                Else
                    ' Example: half of 2000 is 1000, over LIMITE 500, so exempt 500 and taxed
                    ' 1500.
                    lREGRESA(1) = LIMITE
                    lREGRESA(2) = (lREGRESA(0) - LIMITE)
                    lREGRESA(3) = LIMITE
                End If

                ' Caps the accumulated exemption at LIMITE. Example: AcumEx 300 plus 500 exceeds
                ' 500, so exempt now becomes 200, floored at 0, and the accumulation becomes 500;
                ' only slots 1 and 3 change here.
                If AcumEx + lREGRESA(3) > LIMITE Then
                    lREGRESA(1) = LIMITE - AcumEx
                    If lREGRESA(1) < 0 Then lREGRESA(1) = 0
                    lREGRESA(3) = LIMITE
                Else
                    lREGRESA(3) = AcumEx + lREGRESA(3)
                End If

            End If
            SUB_DESCANSO_ = lREGRESA
        Catch ex As Exception
            ' The error is shown and swallowed, so the function returns Nothing and callers
            ' indexing the result would fail.
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except the nExentos argument is replaced by a day count derived
    ''' from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim lREGRESA(0 To 4) As Double
            Dim LIMITE As Double
            If Dias > 0 Then

                'Cambio de  funcion 31/01/2017
                Dim uma As Double
                uma = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to whole days: 1.5 truncates to 1, has a fraction, so 2; exactly
                ' 2 stays 2.
                nExentos = IIf(Dias - CDbl(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                LIMITE = uma * 5 * nExentos

                lREGRESA(0) = mTRAB.SueldoDiario * 2 * Dias
                ' Same three-way split and accumulation cap as SUB_DESCANSO_.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    lREGRESA(1) = lREGRESA(0)
                    lREGRESA(3) = lREGRESA(0)
                ElseIf lREGRESA(0) / 2 <= LIMITE Then
                    lREGRESA(1) = lREGRESA(0) / 2
                    lREGRESA(2) = lREGRESA(0) / 2
                    lREGRESA(3) = lREGRESA(0) / 2
                Else
                    lREGRESA(1) = LIMITE
                    lREGRESA(2) = (lREGRESA(0) - LIMITE)
                    lREGRESA(3) = LIMITE
                End If

                If AcumEx + lREGRESA(3) > LIMITE Then
                    lREGRESA(1) = LIMITE - AcumEx
                    If lREGRESA(1) < 0 Then lREGRESA(1) = 0
                    lREGRESA(3) = LIMITE
                Else
                    lREGRESA(3) = AcumEx + lREGRESA(3)
                End If

            End If
            SUB_FESTIVO_ = lREGRESA
        Catch ex As Exception
            ' As above, an exception leaves the return value Nothing.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total; without a capture the Total already on 10A is kept, and
    ''' either way all of it is taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 is added to, not assigned, so calling this twice counts 10A twice.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only runs when 10C is captured; otherwise 10C keeps whatever it held and nothing is
    ''' accumulated.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("10C").Capturado Then
                    ' Cap1 is scaled by a seventh of the daily salary, doubled. Example: Cap1 3
                    ' and salary 700 give 3 × 100 × 2 = 600.
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' AplicaUma must be exactly "SI" to use the UMA; any other text uses the
                    ' minimum wage.
                    Dim limit As Double = IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim limit1 As Double = limit * 5
                    If Not .Item("10C").Total = 0 Then
                        ' The all-exempt test compares the salary with the single-day reference,
                        ' while the cap below uses five times it.
                        If mTRABAJADOR.SueldoDiario <= limit Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            If .Item("10C").Total / 2 <= limit1 Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = limit1
                                .Item("10C").Gravado = .Item("10C").Total - limit1
                            End If

                            Dim GResumen As Double
                            ' Sums the Exento currently stored on 10, 17 and 18, so their routines
                            ' have to run first for their exemptions to count against the cap.
                            GResumen = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If GResumen > limit1 Then

                                ' Inside this branch limit1 minus GResumen is negative, so Max
                                ' gives 0 and the whole 10C total is taxed.
                                .Item("10C").Exento = Math.Max(0, limit1 - GResumen)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            End If

                        End If
                        ' EX10 and EXEN grow only when the 10C total is non-zero.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 10A: captured Cap1 replaces Total, the total joins PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to company keys 001 to 005; the amount is either captured in Cap1 or, for
    ''' workers flagged COMP_EJECUTIVA in the extra-data table, 13 percent of daily salary over the
    ''' paid days, capped by the reference wage.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            '---DECLARACION DE VARIABLES---

            Dim uma As Double
            Dim CG1 As Double
            Dim GUarro As Double
            Dim lRESTA As Double
            Dim LPERCEP As Double

            '-------- CAMBIO DE COMPENSACION EJECUTIVA -----------
            Dim lNOINSERTAR_PGR1 As Boolean
            Dim primas As Double
            Dim aplica As Boolean
            With mCONCEPTOS

                '---INICIALIZA VARIABLES---

                'UMA DIARIO ABRIL 2016

                uma = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim DIAS As Double
                DIAS = mPERIODO.Dias
                lRESTA = 0
                ' CG1 is still 0 at this point, so concept 13's Total is reset to 0 just below,
                ' before any company test; other companies keep Total 0 and untouched Exento and
                ' Gravado.
                lNOINSERTAR_PGR1 = False

                'FIN ---INICIALIZA VARIABLES---

                'Copia capturado a total
                .Item("13").Total = CG1

                'Caso 1.- Activar Compensacion Ejecutiva

                If mTRABAJADOR.ClaveCompania.Trim = "001" Or _
                   mTRABAJADOR.ClaveCompania.Trim = "002" Or _
                   mTRABAJADOR.ClaveCompania.Trim = "003" Or _
                   mTRABAJADOR.ClaveCompania.Trim = "004" Or _
                   mTRABAJADOR.ClaveCompania.Trim = "005" Then

                    ' Caso 2.- Existen datos capturados

                    If mCONCEPTOS.Item("13").Capturado Then

                        'SI SE ENCUENTRA LA "X"

                        ' Caso 3.- SE CAPTURO UN MONTO EN EXENTOS

                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            ' A captured amount is used as is; aplica stays False, so the formula
                            ' below is skipped and the whole amount is taxed.
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            CG1 = mCONCEPTOS.Item("13").Total

                            'NO exite monto, se capturo un alta dentro del periodo 
                            'formulo dentro de calculo
                        ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then

                            ' Cap3 equal to 1, like no capture at all, sends the worker to the
                            ' extra-data lookup and the formula.
                            lNOINSERTAR_PGR1 = True

                        Else 'Caso 4.- No se  capturo la X
                            CG1 = 0
                            mCONCEPTOS.Item("13").Total = CG1
                        End If
                    Else ' No  existen datos capturados
                        lNOINSERTAR_PGR1 = True
                    End If


                    'FORM ORIGINAL
                    If lNOINSERTAR_PGR1 Then
                        Dim LDTrabajadorD() As DataRow
                        ' The single quote in the worker key is doubled so it cannot break the
                        ' DataTable.Select filter text.
                        LDTrabajadorD = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        If LDTrabajadorD.Length > 0 Then
                            ' A null COMP_EJECUTIVA counts as not eligible, as does a missing row.
                            aplica = IIf(Not IsDBNull(LDTrabajadorD(0)("COMP_EJECUTIVA")), LDTrabajadorD(0)("COMP_EJECUTIVA"), False)
                        Else
                            aplica = False
                        End If
                    End If


                    If aplica Then
                        ' Caso 8.- Departamento No elegible
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & gPARAMS02.NoPagaFondoDepto & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",", CompareMethod.Binary) > 0 Then
                            ' Leaving here keeps Total at 0 and Exento and Gravado as they were
                            ' received.
                            Exit Function
                        End If

                        ' Caso 9.- Puesto No elegible
                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & gPARAMS02.NoPagaFondoPuesto & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",", CompareMethod.Binary) > 0 Then
                            Exit Function
                        End If

                        ' Caso 10.- Asignacion de Formula del calculo
                        '/////////// Compensacion Ejecutiva 05/MAY/2016 Varios Conceptos

                        LPERCEP = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                        GUarro = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                        lRESTA = .Item("DAUS").Total

                        ' Paid days are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus DIASO,
                        ' floored at 0 below.
                        LPERCEP = .Item("DVIG").Total + GUarro - lRESTA
                        LPERCEP = LPERCEP + .Item("DIASO").Total
                        If LPERCEP <= 0 Then LPERCEP = 0

                        ' Reduces to reference × 1.3 × days. Example: reference 100 and 15 days
                        ' give a ceiling of 1950.
                        primas = uma * 10 * 30 * 0.13 / 30 * LPERCEP
                        CG1 = mTRABAJADOR.SueldoDiario * 0.13 * LPERCEP

                        ' Example: salary 1500 × 0.13 × 15 = 2925 exceeds 1950, so 1950 is paid;
                        ' the cap bites whenever salary exceeds ten times the reference.
                        If CG1 > primas Then CG1 = primas
                        mCONCEPTOS.Item("13").Cap2 = CG1

                        .Item("13").Total = CG1
                    End If

                    ' Concept 13 is wholly taxed and, unlike 13A, is not added to PGR1 here.
                    .Item("13").Exento = 0#
                    .Item("13").Gravado = CG1
                End If ''final return - llave cond de activacion

            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Captured Cap1 replaces Total, otherwise the existing Total stays; the result joins PGR1 and
    ''' is fully taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Here a non-zero Cap1 rather than Capturado decides whether Total is replaced.
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        ' Cap1 counts double shifts at twice the daily salary. Example: 2 shifts
                        ' at 400 give 1600.
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added in every case. Example: 1600 plus Cap2 100 gives 1700.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            ' Cap1 counts days at the daily salary; a zero Cap1 uses the amount in
                            ' Cap2 instead.
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' Concept 16 is fully exempt and is not added to PGR1.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                ' Cap2 is added even when not captured, onto whatever Total 16A already held.
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                ' As with 16A, Cap2 is added on top of the captured or existing Total.
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                ' Cap2 is added to the Total; 17B is fully taxed and is not added to PGR1.
                .Item("17B").Total += .Item("17B").Cap2
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim limit As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Double pay for Cap1 days plus an amount in Cap2. Example: 1 day at 500 gives
                    ' 1000; the whole total, exempt part included, joins PGR1.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0
                    ' Half the total is exempt, capped at 5 times the reference for fewer than 2
                    ' days and 10 times from 2 days. Example: 3 days at 500 give 3000, half 1500,
                    ' cap 1000, so 1000 exempt and 2000 taxed.
                    If .Item("17").Cap1 < 2 Then
                        If (.Item("17").Total / 2) > limit * 5 Then
                            .Item("17").Exento = limit * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If (.Item("17").Total / 2) > limit * 10 Then
                            .Item("17").Exento = limit * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned, not added to, so it holds only this run's exemption.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim limit As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Same rules as concept 17: double pay plus Cap2, half exempt within a 5- or
                    ' 10-times cap by day count.
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If (.Item("18").Total / 2) > limit * 5 Then
                            .Item("18").Exento = limit * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If (.Item("18").Total / 2) > limit * 10 Then
                            .Item("18").Exento = limit * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is likewise overwritten, and p_10C later reads this Exento.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Runs when any of Cap1 or Cap2 is non-zero or the concept is captured;
                    ' otherwise 19 is left as received.
                    If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then
                        ' Days in Cap2 take precedence and skip all the eligibility checks applied
                        ' to Cap1.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim lLIMIT As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The exemption is the reference wage once per Sunday, and the excess
                            ' is taxed.
                            If .Item("19").Total > lLIMIT * .Item("19").Cap2 Then
                                .Item("EX19").Total = lLIMIT * .Item("19").Cap2
                                .Item("19").Exento = lLIMIT * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' InStr returns the match position, and any non-zero position counts
                            ' as True; each exclusion clears Capturado and leaves 19's amounts as
                            ' received.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers whose rest day is Sunday get no prima.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Example: 2 Sundays × 500 × PrimaDominical 0.25 = 250; reference 100
                            ' caps the exemption at 200, leaving 50 taxed, and nothing goes to
                            ' PGR1.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim lLIMIT As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > lLIMIT * .Item("19").Cap1 Then
                                .Item("EX19").Total = lLIMIT * .Item("19").Cap1
                                .Item("19").Exento = lLIMIT * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function


End Class
