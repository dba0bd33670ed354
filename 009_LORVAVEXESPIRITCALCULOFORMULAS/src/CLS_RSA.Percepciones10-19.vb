' Computes the earnings concepts from 10 through 19 of a payroll run: overtime, holidays and rest
' days worked, Sunday premium, advances, bonuses and other amounts captured per worker. Each
' public formula reads captured inputs (Cap1, Cap2, Capturado) from the string-keyed concept
' collection and writes Total, Exento and Gravado back into it. The formulas also add into the
' shared accumulators PGR1 and EXEN and into companion totals such as EX10, EX17, EX18 and EX19.
' p_10_HORAS_EXTRAS_ adds into concepts 17 and 18, while p_17_FESTIVOTRABAJADO_ and
' p_18_DESCANSOTRABAJADO_ assign them outright, so call order decides which values survive. Each
' formula catches its errors and shows them in a message box instead of rethrowing.
#Region "Importaciones"
Imports System
Imports Procesos.MOD_PERIODO


Imports Espiritsystem.MOD_CONCEPTO
Imports Espiritsystem.MOD_EMPRESA
Imports Espiritsystem.MOD_TRABAJADOR
Imports Espiritsystem.MOD_DEPARTAMENTO
Imports Procesos.MOD_INCIDENCIAS
#End Region

#Region "Espacio de Nombres"
#End Region

Partial Public Class CLS_RSA
    Implements I_FORMULARIO

#Region "Declaracion De Variables"
#End Region

#Region "Formulas/ Formula 10 HORAS EXTRAS"
    ''' <summary>
    ''' Prices the overtime records in two passes. The first pass merges the records into one
    ''' CLS_TIEMPoEXTRA per week, keyed by the week number as text. The second pass splits each
    ''' week's current overtime hours into doubles and triples, then prices the doubles, triples,
    ''' holidays and rest days through the private helpers. Each helper returns an array holding the
    ''' full amount at index 0, the exempt part at index 1 and the part added to PGR1 at index 2.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime collection, no concept is touched, and 10, EX10 and 11 keep whatever
        ' values they already had.
        If mCONCEPTOSHrs IsNot Nothing Then

            Try

                Dim fCONCEPTO As CLS_TIEMPoEXTRA

                With mCONCEPTOS
                    ' Only 10, EX10 and 11 are zeroed here. The Totals of 17, 18, EX17, EX18, PGR1
                    ' and EXEN, and every Cap1 and Exento field, are added onto, so the caller
                    ' must reset them first if a fresh result is wanted.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim tCONCEPTOS As New CLS_TIEMPoEXTRA_COLLECTION

                    ' Records are merged only while consecutive records share a week. The input
                    ' must be grouped by Semana, or a week that reappears later gets a second
                    ' entry under the same key.
                    Dim lastSemana As Integer
                    For Each tHrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs

                        ' A change of week starts a new accumulator. A repeat of the previous week
                        ' fetches the accumulator already stored for it.
                        If tHrs.Semana <> lastSemana Then
                            fCONCEPTO = New CLS_TIEMPoEXTRA
                            fCONCEPTO.ClaveConcepto = tHrs.Semana.ToString
                        Else
                            fCONCEPTO = tCONCEPTOS.Item(tHrs.Semana.ToString)
                        End If

                        With fCONCEPTO
                            .DescansoActuales += tHrs.DescansoActuales
                            .DescansoAnteriores += tHrs.DescansoAnteriores
                            .DescansoTotal += tHrs.DescansoTotal
                            .FestivoActual += tHrs.FestivoActual
                            .FestivoAnteriores += tHrs.FestivoAnteriores
                            .FestivoTotal += tHrs.FestivoTotal
                            .HorasExtraActuales += tHrs.HorasExtraActuales
                            .HorasExtraAnteriores += tHrs.HorasExtraAnteriores
                            .HorasExtraTotales += tHrs.HorasExtraTotales
                            .ClavePeriodo = tHrs.ClavePeriodo
                            .Semana = tHrs.Semana
                            ' One truncated record is enough to mark the whole week as truncated,
                            ' and a truncated week is skipped in the pricing pass.
                            .IsSemanaTrunca = .IsSemanaTrunca Or tHrs.IsSemanaTrunca
                        End With

                        ' A new accumulator is stored only after its first record has been added
                        ' in, so the stored object already carries that record's hours.
                        If tHrs.Semana <> lastSemana Then tCONCEPTOS.Add(fCONCEPTO)
                        lastSemana = tHrs.Semana

                    Next

                    'EMPEZAMOS A CALCULAR LOS CONCEPTOS POR SEMANA
                    For Each tHrs As CLS_TIEMPoEXTRA In tCONCEPTOS


                        '*** CALCULO DE DOBLES
                        Dim fHorasDobles As Double()  '1) NO EXENTAS, 2) EXENTAS 3) 10A
                        ' Set to 1, this allows one weekly exemption cap of five minimum wages for
                        ' doubles and rest days. The holiday helper recomputes its own count.
                        Dim nCantExentos As Double = 1

                        '09.07.2021 conceptos triples
                        With tHrs
                            ' The first 9 current hours of the week are doubles and the rest are
                            ' triples. For example, 12 hours give 9 doubles and 3 triples, and 7
                            ' hours give 7 doubles and 0 triples. Only HorasExtraActuales is split
                            ' here, not the earlier or total hours.
                            .HorasExtraDobles += IIf(tHrs.HorasExtraActuales >= 9, 9, tHrs.HorasExtraActuales)
                            .HorasExtraTriples += IIf(tHrs.HorasExtraActuales >= 9, tHrs.HorasExtraActuales - 9, 0)
                        End With

                        ' A truncated week prices nothing for 10, 11, 17, 18 or PGR1.
                        If tHrs.IsSemanaTrunca = True Then

                        Else
                            ' The weekly double hours go to concept 10 and its exempt part goes to
                            ' EX10. Only index 2, the non-exempt remainder, is added to PGR1.
                            fHorasDobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, tHrs.HorasExtraDobles, 0, nCantExentos)

                            .Item("10").Cap1 += tHrs.HorasExtraDobles
                            .Item("10").Total += fHorasDobles(0)
                            .Item("EX10").Total += fHorasDobles(1)
                            .Item("PGR1").Total += fHorasDobles(2)
                            .Item("10").Exento += fHorasDobles(1)
                            ' Gravado is recomputed from the running Total and Exento, so after
                            ' each week it reflects every week priced so far.
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            '*** CALCULO DE TRIPLES
                            Dim fHorasTriples As Double()  '1) NO EXENTAS, 2) EXENTAS, 3) 11A
                            ' Triple hours carry no exemption. The helper leaves index 1 at zero,
                            ' and concept 11 is fully taxable.
                            fHorasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, tHrs.HorasExtraTriples)

                            .Item("11").Cap1 += tHrs.HorasExtraTriples
                            .Item("11").Total += fHorasTriples(0)
                            .Item("PGR1").Total += fHorasTriples(2)
                            ' Assigned rather than added, so Exento of 11 is forced to zero on
                            ' every week.
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            '*** CALCULO DE FESTIVOS
                            Dim fFestivo As Double()  '1) NO EXENTAS, 2) EXENTAS 3) 17 A
                            ' Holiday days use FestivoActual for the week. The helper derives its
                            ' own exemption count from the number of days, so nCantExentos has no
                            ' effect on the result.
                            fFestivo = SUB_FESTIVO_(mTRABAJADOR,
                                                    mPERIODO,
                                                    tHrs.FestivoActual,
                                                    0,
                                                    nCantExentos)

                            .Item("17").Cap1 += tHrs.FestivoActual
                            .Item("17").Total += fFestivo(0)
                            .Item("EX17").Total += fFestivo(1)
                            .Item("PGR1").Total += fFestivo(2)
                            .Item("17").Exento += fFestivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            '*** CALCULO DE DESCANSOS
                            Dim fDescansos As Double()  '1) NO EXENTAS, 2) EXENTAS 3) 18 A
                            ' Rest days worked are priced per day at twice the daily wage, with
                            ' the same single weekly cap of five minimum wages used for doubles.
                            fDescansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, tHrs.DescansoActuales, 0, nCantExentos)


                            .Item("18").Cap1 += tHrs.DescansoActuales
                            .Item("18").Total += fDescansos(0)
                            .Item("EX18").Total += fDescansos(1)
                            .Item("PGR1").Total += fDescansos(2)
                            .Item("18").Exento += fDescansos(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    Next

                    ' EXEN receives EX10 plus EX17 and EX18. EX17 and EX18 were not zeroed at the
                    ' start, so any value they held before this call is included too.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total
                End With


            Catch ex As Exception
                ' Any error in either pass is only shown in a message box, and the concepts are
                ' left partly updated.
                System.Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try

        End If

    End Function

    ''' <summary>
    ''' Triple time pays one eighth of the daily wage, times three, times the hours. With a daily
    ''' wage of 400 and 3 hours, that is 400/8*3*3 = 450, and the whole 450 goes to PGR1. Zero or
    ''' negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal Horas As Double) As Double()

        Try
            ' In VB this declares indices 0 to 3. Only 0 to 2 carry results.
            Dim vCONCEPTO(3) As Double

            With mTRABAJADOR
                If Horas > 0 Then
                    'FORMULA: (COTIZACION_DIARIA / 8) * 3 * NUMERO DE HORAS
                    vCONCEPTO(0) = ((.SueldoDiario / 8) * 3 * Horas)
                    vCONCEPTO(2) = vCONCEPTO(0)
                    vCONCEPTO(2) = vCONCEPTO(0)

                End If
            End With

            Return vCONCEPTO

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double time pays one eighth of the daily wage, times two, times the hours. Half of the
    ''' amount is exempt, up to five minimum wages times nExentos. A daily wage at or below the
    ''' minimum wage makes the whole amount exempt, and index 2 stays zero.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal Horas As Double, ByVal MontoAnterior As Double,
                                                   ByVal nExentos As Integer) As Double()

        Try
            Dim cPeriodo As CLS_PERIODO
            Dim SueldoMinimo As Double
            Dim fMontoExento As Double

            Dim vConcepto(3) As Double

            With mTRABAJADOR

                cPeriodo = mPERIODO

                If Horas > 0 Then
                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, cPeriodo)
                    ' With a minimum wage of 250 and nExentos 1, the exemption cap is 1250.
                    fMontoExento = (SueldoMinimo * 5 * nExentos)
                    vConcepto(0) = ((.SueldoDiario / 8) * 2 * Horas)

                    ' In this case index 2 stays zero, so p_10_HORAS_EXTRAS_ adds nothing to PGR1
                    ' for these hours.
                    If .SueldoDiario <= SueldoMinimo Then
                        vConcepto(1) = vConcepto(0)

                    Else
                        ' For example, a daily wage of 400 and 9 hours give 900. Half is 450,
                        ' which is not above a cap of 1250, so 450 is exempt and 450 goes to PGR1.
                        ' Above the cap, only the cap is exempt and the whole remainder goes to
                        ' PGR1.
                        If vConcepto(0) / 2 <= fMontoExento Then
                            vConcepto(1) = (vConcepto(0) / 2)
                            vConcepto(2) = (vConcepto(0) / 2)
                        Else
                            vConcepto(1) = (fMontoExento)
                            vConcepto(2) = (vConcepto(0) - fMontoExento)
                        End If
                    End If
                End If
            End With

            Return vConcepto
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days worked. It uses the same exempt-half rule as the doubles helper, but the
    ''' base is the whole daily wage per day rather than per hour.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal Dias As Double,
                                          ByVal MontoAnterior As Double,
                                          ByVal nExentos As Double) As Double()

        Try
            Dim cPeriodo As CLS_PERIODO
            Dim SueldoMinimo As Double
            Dim fMontoExento As Double

            Dim vConcepto(3) As Double

            With mTRABAJADOR

                cPeriodo = mPERIODO

                If Dias > 0 Then
                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, cPeriodo)
                    fMontoExento = (SueldoMinimo * 5 * nExentos)
                    ' For example, a daily wage of 400 and 1 day give 800. Half is 400, which is
                    ' under a cap of 1250 with a minimum wage of 250, so 400 is exempt and 400 is
                    ' taxable.
                    vConcepto(0) = (.SueldoDiario * 2 * Dias)

                    If .SueldoDiario <= SueldoMinimo Then
                        vConcepto(1) = vConcepto(0)
                    Else
                        If vConcepto(0) / 2 <= fMontoExento Then
                            vConcepto(1) = (vConcepto(0) / 2)
                            vConcepto(2) = (vConcepto(0) / 2)
                        Else
                            vConcepto(1) = (fMontoExento)
                            vConcepto(2) = (vConcepto(0) - fMontoExento)
                        End If
                    End If
                End If
            End With

            Return vConcepto
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holidays worked at twice the daily wage per day. The exemption cap grows with the
    ''' number of days worked.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal Dias As Double,
                                 ByVal MontoAnterior As Double,
                                 ByVal nExentos As Double) As Double()

        Try
            Dim cPeriodo As CLS_PERIODO
            Dim SueldoMinimo As Double
            Dim fMontoExento As Double

            Dim vConcepto(3) As Double

            With mTRABAJADOR

                cPeriodo = mPERIODO

                If Dias > 0 Then
                    SueldoMinimo = GetSalarioMinimo_(mTRABAJADOR, cPeriodo)
                    ' The passed nExentos is replaced by the days rounded up to a whole number.
                    ' For example, 1.5 days give 2, so the cap becomes 10 minimum wages, while
                    ' exactly 2 days also give 2.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    fMontoExento = (SueldoMinimo * 5 * nExentos)
                    vConcepto(0) = (.SueldoDiario * 2 * Dias)

                    If .SueldoDiario <= SueldoMinimo Then
                        vConcepto(1) = vConcepto(0)
                    Else
                        If vConcepto(0) / 2 <= fMontoExento Then
                            vConcepto(1) = (vConcepto(0) / 2)
                            vConcepto(2) = (vConcepto(0) / 2)
                        Else
                            vConcepto(1) = (fMontoExento)
                            vConcepto(2) = (vConcepto(0) - fMontoExento)
                        End If
                    End If
                End If
            End With

            Return vConcepto
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas / Formula 10 A horas DObles Capturadas por el usuarios pero que son gravables"
    ''' <summary>
    ''' Takes the captured amount for 10A as is, adds it to PGR1 and treats it as fully taxable. The
    ''' ANUALES, SALDOS and overtime collections are not read.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
              ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                ' When 10A was not captured, its Total is not reset, so whatever value it already
                ' held is still added to PGR1.
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If


                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0

                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 12 ANTICIPO DE SUELDO "
    ''' <summary>
    ''' Pays Cap1 days at the daily wage plus Cap2 as a fixed amount, all of it taxable and added to
    ''' PGR1. For example, Cap1 2, a daily wage of 400 and Cap2 100 give 900.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A zero Cap1 leaves Total as it was, so Cap2 is added onto that earlier value
                    ' rather than onto zero.
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    ' Cap2 is added as an amount, not multiplied by the wage.
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 13 GRATIFICACIONES"
    ''' <summary>
    ''' Uses the same days-times-wage plus fixed-amount rule as concept 12, applied to concept 13.
    ''' The whole Total is taxable and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' With Cap1 at zero, Total is not reset before Cap2 is added.
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("13").Total += .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 14 RETROACTIVO"
    ''' <summary>
    ''' Cap1 is the taxable retroactive amount and Cap2 the exempt amount. For example, Cap1 1000
    ''' and Cap2 200 give a Total of 1200, add 1000 to PGR1 and add 200 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim fCantidad As Double
                Dim fExento As Double
                If .Item("14").Cap1 <> 0 Then
                    fCantidad = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    fExento = .Item("14").Cap2
                End If
                ' Gravado and Exento are set straight from the two inputs rather than derived from
                ' Total.
                .Item("14").Total = fCantidad + fExento
                .Item("PGR1").Total += fCantidad
                .Item("EXEN").Total += fExento

                .Item("14").Exento = fExento
                .Item("14").Gravado = fCantidad
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 15 TURNOS DOBLES"
    ''' <summary>
    ''' Pays each double shift at two daily wages, plus Cap2 as an amount, all of it taxable. For
    ''' example, Cap1 1, a daily wage of 400 and Cap2 50 give 850.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' In both branches, a Cap1 of zero gives a base of zero and any other value gives
                ' Cap1 times two daily wages. Unlike concepts 12 and 13, Total is always
                ' reassigned before Cap2 is added.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 16 COMPENSACIONES"
    ''' <summary>
    ''' Uses the same days-times-wage plus fixed-amount rule as concept 12, applied to concept 16.
    ''' The whole Total is taxable and added to PGR1, and a zero Cap1 keeps the earlier Total.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 16A EVENTOS"
    ''' <summary>
    ''' Cap1 is taken as the amount itself and is fully taxable.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 16B HONORARIOS DE PMO"
    ''' <summary>
    ''' Cap1 is taken as the amount itself and is fully taxable, with the same rule as 16A.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 17 FESTIVO TRABAJADOS"
    ''' <summary>
    ''' Prices captured holidays worked at twice the daily wage per day plus Cap2. The whole Total
    ''' goes to PGR1, whereas p_10_HORAS_EXTRAS_ sends only the non-exempt part. Concept 17, its
    ''' Exento and EX17 are assigned outright here, replacing anything added earlier.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' For example, Cap1 1, a daily wage of 400 and Cap2 0 give a Total of 800.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    ' Below 2 days, half the Total is exempt up to 5 minimum wages, and from 2
                    ' days on, up to 10. For example, Cap1 1 with a Total of 800 and a minimum
                    ' wage of 250 gives half 400, under 1250, so 400 is exempt. Cap1 3 with a
                    ' daily wage of 1000 gives a Total of 6000 and half 3000, above 2500, so the
                    ' exemption is capped at 2500.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > (SalarioMinimo * 5) Then
                            .Item("17").Exento = SalarioMinimo * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > (SalarioMinimo * 10) Then
                            .Item("17").Exento = SalarioMinimo * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 mirrors this exemption, replacing any value added by the overtime
                    ' formula. EXEN is not updated here.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 18 DESCANSO TRABAJADOS"
    ''' <summary>
    ''' Uses the same rules as concept 17 for rest days worked. The whole Total goes to PGR1, Exento
    ''' is half the Total capped at 5 or 10 minimum wages depending on whether Cap1 is below 2, and
    ''' EX18 is overwritten.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0

                    ' For example, Cap1 1 and a daily wage of 400 give a Total of 800. Half is
                    ' 400, under 5 minimum wages of 250 = 1250, so 400 is exempt and 400 is
                    ' taxable.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > (SalarioMinimo * 5) Then
                            .Item("18").Exento = SalarioMinimo * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > (SalarioMinimo * 10) Then
                            .Item("18").Exento = SalarioMinimo * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Formulas/ Formula 19 PRIMA DOMINICAL"
    ''' <summary>
    ''' Prices the Sunday premium as Sundays times daily wage times gPARAMS02.PrimaDominical. Each
    ''' Sunday is exempt up to one UMA_Diario or one SalarioMinimoDf, chosen by the Exento_UMA flag.
    ''' Nothing here is added to PGR1 or EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' With Cap1 and Cap2 both zero and only Capturado set, neither inner branch
                    ' runs, and concept 19 keeps its previous values.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        ' Cap2 takes precedence over Cap1 and skips every exclusion check below.
                        ' For example, with a multiplier of 0.25, Cap2 2 and a daily wage of 400
                        ' give 200. With an exempt value of 100, the cap is 200, so all 200 is
                        ' exempt.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' IIf evaluates both parameter values and returns an Object, which is
                            ' converted to Double here.
                            Dim EXENTO As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > (EXENTO * .Item("19").Cap2) Then
                                .Item("EX19").Total = EXENTO * .Item("19").Cap2
                                .Item("19").Exento = EXENTO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ' The Cap1 path applies in order the exclusion checks for worker type,
                        ' department, position and Sunday rest day. The first match sets Capturado
                        ' to False and leaves the function with Total and EX19 unchanged.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The exclusion lists are matched as substrings of ",code,", so each
                            ' list must start and end with a comma for its first and last codes to
                            ' match.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If


                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers whose first or second rest day is exactly "DOMINGO" after
                            ' trimming get no premium. The comparison is case-sensitive.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Uses the same pricing and per-Sunday exemption cap as the Cap2
                            ' branch, with Cap1 as the number of Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim EXENTO As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > (EXENTO * .Item("19").Cap1) Then
                                .Item("EX19").Total = EXENTO * .Item("19").Cap1
                                .Item("19").Exento = EXENTO * .Item("19").Cap1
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
            System.Windows.Forms.MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#End Region


End Class
