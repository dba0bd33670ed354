' Computes a worker's final settlement by running concept formulas in a fixed order over one
' shared collection of concepts keyed by code. A second collection supplies annual and monthly
' accumulations, and a balances collection supplies fund and savings-box amounts.
' ProcesarCalculoFiniquito drives the run: day counts, then each perception, then the PERC, EXEN
' and PGR1 aggregates, and, only when PERC is positive, deductions, tax, social security,
' provisions and closing totals. The formulas pass results to each other through concept fields,
' such as DVAC, 20A, 42, 45 and PGR1, so changing the call order changes results even when no
' formula changes. Rates and caps come from the global gPARAMS02 parameters and from worker and
' settlement fields.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Final-settlement formulas built on CLS_IXBEFEN. Each method reads and writes concepts by key in
''' the collections it is given. Cap1, Cap2 and Cap3 hold captured values, and Total holds the
''' result. Exento and Gravado split Total into its exempt and taxable parts. PGR1 collects the
''' taxable amount for income tax. Every method catches its own exception, shows it in a message box
''' and returns, so the calculation goes on with whatever values the failed step left.
''' </summary>
Public Class CLS_IXBEFEN_fin
    Inherits CLS_IXBEFEN
    Dim OPERACION As String
    ''' <summary>
    ''' Turns captured pending days (DPEND) into the paid concept 05 at the daily wage. The whole
    ''' amount goes to PGR1 and is marked fully taxable. When DPEND is not captured with a nonzero
    ''' Cap1, DPEND.Total ends at zero but concept 05 keeps whatever Total it already held, and that
    ''' Total is still added to PGR1 at the end.
    ''' </summary>
    Public Function p_05_DiasPendientesFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim oPERIODO As CLS_PERIODO
                oPERIODO = mPERIODO

                ' DPEND is cleared first so that an uncaptured or zero capture leaves it at zero.
                ' d_51_ISPT_FIN_ adds DPEND into its day count.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado AndAlso .Item("DPEND").Cap1 <> 0 Then
                    .Item("DPEND").Total = .Item("DPEND").Cap1
                    ' For a period whose category starts with "S", the captured days are scaled by
                    ' 1.1666. For example, 6 days become 6.9996.
                    If Mid(oPERIODO.Categoria, 1, 1) = "S" Then
                        .Item("DPEND").Total = .Item("DPEND").Total * 1.1666
                    End If
                    ' Concept 05 records the scaled days in Cap1 and pays them at the daily wage.
                    ' For example, 6.9996 days at 300 a day give 2099.88.
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                End If

                ' Runs whether or not DPEND was captured, so the existing 05 Total is always
                ' counted as taxable income here.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices overtime concepts 10, 11, 17 and 18 and splits each into exempt and taxable parts.
    ''' Concepts 10, 17 and 18 share one exemption cap, consumed in that order through EX10 and
    ''' EX17. Taxable parts are added to PGR1. The mCONCEPTOSHrs argument is not read.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'Horas Extras
            With mCONCEPTOS
                Dim ConceptoAplica As Integer
                Dim ConceptoEx As Double

                Dim oTRABAJADOR As CLS_TRABAJADOR
                oTRABAJADOR = mTRABAJADOR

                ' Only 10, 11 and EX10 are cleared. Concepts 17, 18, EX17 and EX18 keep prior
                ' values until their own blocks run.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The multiplier depends only on the hours captured in concept 10, and it is
                ' reused for 17 and 18. Fewer than 9 hours give 1; 9 or more give 2. It is read
                ' before 10's Capturado flag is checked.
                ConceptoAplica = IIf(.Item("10").Cap1 < 9, 1, 2)

                If .Item("10").Capturado Then
                    ' Hours mode: the hourly rate is the daily wage over 8, doubled, times Cap1
                    ' hours. A wage of 400 and 5 hours give 50 × 2 × 5 = 500. When Cap1 and Cap2
                    ' are both nonzero, neither mode applies and Total stays at the zero set
                    ' above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = ((oTRABAJADOR.SueldoDiario / 8) * 2) * .Item("10").Cap1
                    End If

                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The cap is 5 days of UMA or of the minimum wage, chosen by the concept's
                    ' Exento_UMA flag, times the multiplier. With a base of 100 and a multiplier
                    ' of 1 it is 500.
                    ConceptoEx = (IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * ConceptoAplica

                    ' A worker earning no more than the minimum wage has the whole amount exempt,
                    ' and nothing is added to PGR1.
                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt up to the cap. A Total of 500 with a
                        ' cap of 500 exempts 250 and adds 250 to PGR1. A Total of 1200 exempts
                        ' only 500 and adds 700.
                        If (.Item("10").Total / 2) <= ConceptoEx Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = ConceptoEx
                            .Item("PGR1").Total += .Item("10").Total - ConceptoEx
                            .Item("10").Exento = ConceptoEx
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ' Concept 11 is paid at three times the hourly rate (wage/8 × 3 × Cap1 hours) and
                ' is fully taxable. With a wage of 400 and 2 hours it is 300.
                If .Item("11").Capturado Then
                    .Item("11").Total = ((oTRABAJADOR.SueldoDiario / 8) * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                '1*******************************************************************************
                'Horas extras triples
                If .Item("17").Capturado Then
                    ' Concept 17 in hours mode pays twice the daily wage per unit in Cap1. Cap2 is
                    ' a fixed amount. Both nonzero leaves Total as it was.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = (oTRABAJADOR.SueldoDiario * 2) * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    ' Recomputed with 17's own Exento_UMA flag but the multiplier from concept 10.
                    ConceptoEx = (IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * ConceptoAplica

                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The exemption already granted to 10 (EX10) is charged against the same
                        ' cap. With a cap of 500 and EX10 of 250, a 17 Total of 400 exempts 200
                        ' because 200 + 250 ≤ 500. A Total of 800 exempts only the remaining 250
                        ' and adds 550 to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= ConceptoEx Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = ConceptoEx - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = ConceptoEx - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                    End If
                End If

                '1*******************************************************************************
                'Horas extras Cuadruples
                If .Item("18").Capturado Then
                    ' Same pricing as concept 17: twice the daily wage per unit in Cap1, or the
                    ' fixed Cap2 amount.
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = (oTRABAJADOR.SueldoDiario * 2) * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    ConceptoEx = (IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5) * ConceptoAplica

                    If oTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The cap is now shared three ways: EX10 and EX17 are subtracted before 18
                        ' gets any exemption.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= ConceptoEx Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = ConceptoEx - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = ConceptoEx - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' Only EX18.Total is floored at zero. 18.Exento, 18.Gravado and the PGR1
                        ' addition above use the unfloored difference.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes proportional vacation (20A) and its prima (21) for the settlement, then applies the
    ''' 15-day exemption cap to 21. It writes DVAC, which later formulas read as a day count, and
    ''' adds the taxable parts to PGR1. Captured values in 20A take precedence over the computed
    ''' accrual.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES


        Dim oCON As CLS_CONCEPTO

        Dim DVAC As Integer

        Dim UI As Date
        Dim A, B, C As Double
        Dim primaymedia As Double
        Try

            'TABLA DE VACACIONES
            '---------------------------------------

            Dim mFecha As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString()

            If mFINIQUITO.FechaIngreso >= mFecha Then
                mFecha = mFINIQUITO.FechaIngreso
            End If

            Dim dtAusentismos As DataTable = oTRABAJADOR.GetAusentismos()
            Dim SqlSelect As String
            Dim DiasPermisoConGoce As Integer = 0
            Dim DiasIncapacidad As Integer = 0

            If Not dtAusentismos Is Nothing Then
                SqlSelect = "(fecha_ausentismo>=#" & Format(mFecha, "MM/dd/yyyy") & "#) AND" & " (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                DiasPermisoConGoce = dtAusentismos.Select(SqlSelect).Length

                SqlSelect = "(fecha_ausentismo>=#" & Format(mFecha, "MM/dd/yyyy") & "#) AND" & " (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('I'))"
                DiasIncapacidad = dtAusentismos.Select(SqlSelect).Length
            End If

            With mCONCEPTOS
                ' FINIQUITOS
                'vacional proporcional (20A)
                '--------------------------------
                If .Item("20A").Capturado Then

                    If .Item("20A").Cap1 <> 0 Then

                        .Item("20A").Total = .Item("20A").Cap1 * oTRABAJADOR.SueldoDiario
                        .Item("DVAC").Total = .Item("20A").Cap1
                        .Item("21").Cap1 = .Item("20A").Cap1

                    ElseIf .Item("20A").Cap2 <> 0 Then

                        .Item("20A").Total = .Item("20A").Cap2

                    Else

                        .Item("20A").Total = 0

                    End If

                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    .Item("21").Cap2 = oTRABAJADOR.f_pvaca
                    ' On the captured path the prima is f_pvaca percent of the vacation amount.
                    ' For example, 3000 at 25 gives 750.
                    .Item("21").Total = .Item("20A").Total * (oTRABAJADOR.f_pvaca / 100)

                Else
                    ' EXTRA settlements get no computed vacation, so 20A and 21 keep what they
                    ' held.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
                        Dim SaldoDiasVacaciones As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(oTRABAJADOR.Clave.Trim)

                        ' The accrual runs from the last anniversary of the hire date that is not
                        ' after the leave date. If the computed anniversary falls after the leave,
                        ' it is moved back one year.
                        UI = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < UI Then
                            UI = DateAdd(DateInterval.Year, -1, UI)
                        End If

                        ' Days are counted inclusively, so a leave date 89 days after the
                        ' anniversary gives 90. A positive Dias_AntiguedadVig replaces this count.
                        DVAC = DateDiff(DateInterval.Day, UI, mFINIQUITO.FechaBaja) + 1

                        If oTRABAJADOR.Dias_AntiguedadVig > 0 Then DVAC = oTRABAJADOR.Dias_AntiguedadVig

                        ' PARA OBTENER EL PAGO PROPORCIONAL DE VACACIONES YA NO SE DAN DIAS DE DESCANSO
                        ' NI FALTAS JUSTIFICADAS NI FALTAS INJUSTIFICADAS
                        If oTRABAJADOR.TipoFactor <> "CE" And oTRABAJADOR.TipoFactor <> "SA" And oTRABAJADOR.TipoFactor <> "SE" And oTRABAJADOR.TipoFactor <> "CH" Then
                            If oPERIODO.TipoNomina = "3" Or oPERIODO.TipoNomina = "5" Or oPERIODO.TipoNomina = "6" Then
                                DVAC -= (DiasPermisoConGoce + DiasIncapacidad)
                            End If
                        Else
                            DVAC -= DiasPermisoConGoce
                        End If


                        ' The yearly vacation entitlement is spread per calendar day, and DVAC
                        ' days of it are added to the carried balance. With an entitlement of 12,
                        ' 90 days and a balance of 2: 12/365 × 90 ≈ 2.959, so B ≈ 4.959 days and C
                        ' = B × daily wage.
                        primaymedia = oTRABAJADOR.PrestacionVacaciones / 365

                        B = SaldoDiasVacaciones
                        B = B + (primaymedia * DVAC)

                        C = B * oTRABAJADOR.SueldoDiario
                        A = .Item("20A").Total
                        primaymedia = oTRABAJADOR.PrestacionPrimaVacacional / 100

                        ' DVAC is overwritten with the fractional accrued days.
                        ' p_45_ValesDespensa_FIN later reads DVAC through an Integer, and
                        ' d_51_ISPT_FIN_ adds it into its day count.
                        .Item("DVAC").Total = B
                        .Item("20A").Cap1 = B
                        .Item("20A").Total = C
                        .Item("PGR1").Total += C
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                        ' A captured prima may be days (Cap1, priced at f_pvaca percent), a
                        ' percentage of 20A (Cap2) or a fixed amount (Cap3), checked in that
                        ' order. Otherwise the prima is B days × wage × f_pvaca percent.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = (.Item("21").Cap1 * oTRABAJADOR.SueldoDiario) * (oTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap2 = oTRABAJADOR.f_pvaca
                            ElseIf .Item("21").Cap2 <> 0 Then
                                .Item("21").Total = .Item("20A").Total * (.Item("21").Cap2 / 100)
                            ElseIf .Item("21").Cap3 <> 0 Then
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        Else
                            .Item("21").Cap1 = B
                            .Item("21").Cap2 = oTRABAJADOR.f_pvaca
                            .Item("21").Total = (B * oTRABAJADOR.SueldoDiario) * (oTRABAJADOR.f_pvaca / 100)
                        End If

                    End If
                End If

                'VACACIONES TOPE DE EXENCION
                'PRIMA VACACIONAL
                '-----------------------------------------------
                If .Item("21").Total > 0 Then
                    ' The cap is 15 days of UMA or of the minimum wage, chosen by 21's Exento_UMA
                    ' flag. With a base of 100 it is 1500.
                    Dim TopeExencionMensual As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    ' When an annual collection is supplied, the exemption already taken this year
                    ' (EX21 annual accumulation) is deducted from the cap, except in the first
                    ' period of the year. The result is floored at zero.
                    If Not oANUALES Is Nothing Then
                        'TRABAJADORES ANUALIZADOS
                        '-----------------------------------------
                        oCON = oANUALES("EX21")

                        Dim VacacionesTopeExentas As Double
                        If oPERIODO.IsAnioInicio Then
                            VacacionesTopeExentas = TopeExencionMensual
                        Else
                            VacacionesTopeExentas = TopeExencionMensual - oCON.AcumuladoAnual
                        End If
                        If VacacionesTopeExentas < 0 Then
                            VacacionesTopeExentas = 0
                        End If

                        ' With 600 already exempt, 900 remains. A prima of 750 is then fully
                        ' exempt, while 1200 exempts 900 and adds 300 to PGR1. A prima equal to
                        ' the remaining cap takes the else branch, which yields the same split
                        ' with a zero PGR1 addition.
                        If VacacionesTopeExentas > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = VacacionesTopeExentas
                            .Item("PGR1").Total += .Item("21").Total - VacacionesTopeExentas
                            .Item("21").Exento = VacacionesTopeExentas
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If


                    Else

                        'TRABAJADORES MENSUALES
                        '-----------------------------------------

                        If .Item("21").Total > TopeExencionMensual Then
                            .Item("EX21").Total = TopeExencionMensual
                            .Item("PGR1").Total += (.Item("21").Total - TopeExencionMensual)
                            .Item("21").Exento = TopeExencionMensual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function

    'LIQUIDACION DE VACACIONES NO GOZADAS
    '**************************************
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc
            Dim oFINIQUITO As CLS_FINIQUITO
            With mCONCEPTOS
                oTRABAJADOR = mTRABAJADOR
                oFINIQUITO = mFINIQUITO

                Dim rsVacSALDOS As Data.DataRow()
                Dim Saldo As Double = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0

                If .Item("20B").Capturado Then
                    Saldo = .Item("20B").Cap1
                ElseIf oFINIQUITO.PagaVac = "SI" Then
                    ' Quotes in the worker key are doubled so that the key stays a single literal
                    ' in the Select filter. Only the first matching row is used.
                    rsVacSALDOS = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(oFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                    If rsVacSALDOS.Length > 0 Then
                        Saldo = rsVacSALDOS(0).Item("SALDO")
                        Prestacion = rsVacSALDOS(0).Item("PRESTACION")
                        Duracion = rsVacSALDOS(0).Item("DURACION")
                        .Item("20B").Cap1 = Saldo
                        .Item("20B").Cap2 = Prestacion
                        .Item("20B").Cap3 = Duracion
                    End If

                End If

                ' Cap1–Cap3 are rewritten on every path. A captured Cap1 survives, but Cap2 and
                ' Cap3 become zero. When no balance is found, all three become zero and Total is
                ' zero.
                .Item("20B").Cap1 = Saldo
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion
                .Item("20B").Total = Saldo * oTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Recomputes the prima vacacional (21). A captured 21 is priced here and capped at 15 days of
    ''' UMA or minimum wage, without the annual accumulation used in p_20A_VacacionesProporcion. An
    ''' uncaptured 21 on a non-EXTRA settlement is handed to the base-class routines together with
    ''' the annual collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


        Try
            With mCONCEPTOS

                ' Cap1 holds days, priced at f_pvaca percent. Cap2 holds a percentage applied to
                ' the vacation amount 20A. Cap3 holds a fixed amount.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = (.Item("21").Cap1 * oTRABAJADOR.SueldoDiario) * (oTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap2 = oTRABAJADOR.f_pvaca
                    ElseIf .Item("21").Cap2 <> 0 Then
                        ' This mode reads 20A.Total, so p_20A_VacacionesProporcion must run before
                        ' this method, as it does in ProcesarCalculoFiniquito.
                        .Item("21").Total = .Item("20A").Total * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If

                    Dim TopeExencionMensual As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    ' A prima of 2000 against a cap of 1500 exempts 1500 and adds 500 to PGR1. A
                    ' prima at or under the cap is wholly exempt.
                    If .Item("21").Total > TopeExencionMensual Then
                        .Item("EX21").Total = TopeExencionMensual
                        .Item("PGR1").Total += (.Item("21").Total - TopeExencionMensual)
                        .Item("21").Exento = TopeExencionMensual
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                Else


                    ' Within this branch 21 is not captured, so the proportional base-class
                    ' routine is the one reached.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then


                        If .Item("21").Capturado Then
                            .Item("21").Cap2 = oTRABAJADOR.f_pvaca
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oANUALES)
                        Else
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(oTRABAJADOR, oPERIODO, oCONCEPTOS, oANUALES)
                        End If


                    End If
                End If



            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''Aguinaldo Proporcional
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim dias As Integer
        Dim A As Double
        Dim B As Integer
        Dim mTOPE2 As Double

        Try

            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR

                If .Item("30").Capturado Then
                    ' Captured Cap1 is a number of days paid at the daily wage, and Cap2 is a
                    ' fixed amount.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = (.Item("30").Cap1 * oTRABAJADOR.SueldoDiario)
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else

                    ' EXTRA settlements skip the computed amount, so an uncaptured 30 keeps its
                    ' previous Total before the exemption split below.
                    If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

                        ' The count starts on 1 January of the leave year, or on the hire date
                        ' if that is later.
                        Dim mFecha As Date = "01/01/" & mFINIQUITO.FechaBaja.Year.ToString()

                        If mFINIQUITO.FechaIngreso >= mFecha Then
                            mFecha = mFINIQUITO.FechaIngreso
                        End If

                        Dim dtAusentismos As DataTable = oTRABAJADOR.GetAusentismos()
                        Dim SqlSelect As String
                        Dim DiasPermisoConGoce As Integer = 0


                        ' Only paid-leave absence types F, P, X and S are subtracted here.
                        ' Incapacity days are not.
                        If Not dtAusentismos Is Nothing Then
                            SqlSelect = "(fecha_ausentismo>=#" & Format(mFecha, "MM/dd/yyyy") & "#) AND" & " (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            DiasPermisoConGoce = dtAusentismos.Select(SqlSelect).Length

                        End If

                        ' The count is inclusive, and a positive Dias_AntiguedadVig replaces it
                        ' before paid-leave days are removed.
                        dias = DateDiff(DateInterval.Day, mFecha, mFINIQUITO.FechaBaja) + 1

                        If oTRABAJADOR.Dias_AntiguedadVig > 0 Then dias = oTRABAJADOR.Dias_AntiguedadVig

                        dias -= DiasPermisoConGoce

                        ' Days earned equal the yearly aguinaldo days × worked days / 365. With 15
                        ' days a year and 146 worked days, Cap1 is 6 and, at a wage of 400, Total
                        ' is 2400.
                        A = oTRABAJADOR.PrestacionAguinaldo / 365
                        B = dias
                        mTOPE2 = A * B * oTRABAJADOR.SueldoDiario


                        .Item("30").Cap1 = (A * B)
                        .Item("30").Total = mTOPE2

                    End If

                End If

                Dim AGUI As Double
                ' With a base of 100 the cap is 3000. If EX30 already accumulated 1000, 2000
                ' remains, so a Total of 2400 splits into 2000 exempt and 400 taxable.
                AGUI = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                AGUI = AGUI - mANUALES.Item("EX30").AcumuladoAnual

                AGUI = IIf(AGUI < 0, 0, AGUI)

                ' A Total up to a positive cap is wholly exempt.
                If .Item("30").Total > AGUI And AGUI > 0 Then
                    .Item("EX30").Total = AGUI
                    .Item("30").Exento = AGUI
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= AGUI And AGUI > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf AGUI = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the indemnity (32). Captured values win unless the settlement key is F05. Otherwise
    ''' the first nonzero of AntiguedadMonto, IndemnizacionMeses (30 days each), IndeminizacionDias
    ''' and AntiguedadDias sets the amount. If all four are zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            '-Indemnizacion
            '------------------------------------------
            With mCONCEPTOS.Item("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' Captured modes: Cap1 days at the daily wage, then Cap2, then Cap3 as fixed
                    ' amounts.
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
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' A fixed amount is converted back to days through the daily wage for
                        ' Cap1. Three months give 90 days, so at 400 a day the Total is 36000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' For F05 settlements Cap3 acts as the daily rate instead of the wage,
                        ' whether or not 32 was captured. With a Cap3 of 500, 20 days give 10000.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                            .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the 20-days-per-year indemnity (32A) as a fully taxable amount and adds it to PGR3.
    ''' A captured Cap1 or Cap2 is taken as the amount itself.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        'incluir 20 dias al año en percepciones,si no es ingresado manualmente

        Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            Dim ValorAgui As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("32A").Capturado Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
            Else
                ' AntiguedadDias / 365 × (Antiguedad × 365) reduces to AntiguedadDias ×
                ' Antiguedad. For example, 20 days × 5 years = 100 days, and at 400 a day the
                ' Total is 40000.
                mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
            End If

            oANUALES.Item("PGR3").Total += mCONCEPTOS.Item("32A").Total

            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Passes the captured retirement bonus through from Cap1. When 32B is not captured, its Total
    ''' is left untouched.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the seniority premium (33). The daily rate is capped at twice UMA or twice the
    ''' minimum wage, chosen by 33's AplicaUma flag. Only Total and Cap1 are set here. The exempt
    ''' split is not computed in this method.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim ValorAgui As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With a base of 100 the rate cap is 200. A wage of 400 is paid at 200 a day,
                    ' so a Cap1 of 12 days gives 2400.
                    If mTRABAJADOR.SueldoDiario > (ValorAgui * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (ValorAgui * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' The computed premium applies only from 15 years of seniority. Below that, an
                ' uncaptured 33 keeps its previous Total.
                If mTRABAJADOR.Antiguedad >= 15 Then


                    If mTRABAJADOR.SueldoDiario > (ValorAgui * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' Total = rate × PrimaAntiguedad days × years. For example, 200 × 12 × 16
                        ' = 38400.
                        mCONCEPTOS.Item("33").Total = (ValorAgui * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Liquidates the worker's savings fund (44) as a fully exempt amount and sets EX44 to it. This
    ''' assignment is the starting point that p_44A_LiquidacionFondoAhorroEmpresa adds to, so this
    ''' method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    ' A captured amount is taken from the first nonzero of Cap1, Cap2 and Cap3 and
                    ' is wholly exempt.
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Uncaptured: the fund balance 54 plus the current contribution 42. For
                    ' example, 5000 + 250 = 5250. When balance 54 is missing, 42 is added to
                    ' whatever Total 44 already held.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidates the employer's savings-fund share (44A) the same way as 44, using balance 54A.
    ''' Its exempt amount is added onto EX44 rather than replacing it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes grocery vouchers (45) for the settlement. The amount is capped at 30 days of UMA or
    ''' minimum wage, rounded to whole units, marked exempt up to that cap, and added to EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Para las despensas se deben ajustar los dias a un maximo de 30 dias
        '*******************************************

        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing

        Try
            oTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS

                Dim Am As Integer

                'Si se genera la formula de despensa como una porcion entonces no se pueden obtener los dias reales para poder recalcular el nuevo valor
                'solo para trabajadores de medio dia.
                Am = .Item("DVIG").Total + .Item("DVAC").Total

                '***************************************************************************
                Dim VSM As Double
                VSM = (IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' The cap is rounded to whole units. For example, a base of 103.74 × 30 = 3112.2
                ' gives 3112.
                VSM = Math.Round(VSM, 0)

                Dim DespensaAplicaBase2 As Double = 0, TasaNuevanomina As Double = 0
                .Item("45").Total = 0
                If .Item("45").Capturado Then
                    DespensaAplicaBase2 = .Item("45").Cap1
                Else
                    ' Uncaptured: the daily wage × days × a rate, using ValesDespensaSp for worker
                    ' types starting with "S" and ValesDespensaCp otherwise. For example, 400 × 15
                    ' × 0.1 = 600.
                    If Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        TasaNuevanomina = gPARAMS02.ValesDespensaSp
                        DespensaAplicaBase2 = oTRABAJADOR.SueldoDiario * Am * TasaNuevanomina
                    Else

                        TasaNuevanomina = gPARAMS02.ValesDespensaCp
                        DespensaAplicaBase2 = oTRABAJADOR.SueldoDiario * Am * TasaNuevanomina

                    End If
                End If

                If DespensaAplicaBase2 > VSM Then
                    DespensaAplicaBase2 = VSM
                End If

                ' The fraction rounds up only when it is above 0.5, so 600.5 becomes 600 and
                ' 600.51 becomes 601.
                If DespensaAplicaBase2 - CDbl(Decimal.Truncate(DespensaAplicaBase2)) > 0.5 Then
                    DespensaAplicaBase2 = Decimal.Truncate(DespensaAplicaBase2) + 1
                Else
                    DespensaAplicaBase2 = Decimal.Truncate(DespensaAplicaBase2)
                End If
                .Item("45").Total = DespensaAplicaBase2

                'Total de las despensas
                ' Cantidad sujeta a deducción: por día  Importe que tenga la despensa  , si se recibe únicamente vales de despensa.
                ' Importe que tenga la despensa menos la parte exenta en percepciones gravadas, si se recibe vales de despensa y un sueldo.

                Dim ExentoDespensa As Double = IIf(.Item("45").Total <= VSM, .Item("45").Total, VSM)
                .Item("EX49").Total = ExentoDespensa
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                .Item("45").Exento = ExentoDespensa
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

            End With
        Catch ex As Exception
            ' oTRABAJADOR is assigned as the first step inside the Try, so the message can name
            ' the worker.
            MessageBox.Show("p_45_ValesDespensa_FIN (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Liquidates the savings box (49Y): a captured amount from the first nonzero of Cap1, Cap2 and
    ''' Cap3, or otherwise balance 64 when it exists. With neither, Total is unchanged.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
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
                ElseIf Not mSALDOS.Item("64") Is Nothing Then
                    .Total = mSALDOS.Item("64").Saldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-box interest (49Z) is only taken from a capture. Otherwise Total is unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function

    'Calculo de impuestos de finiquitos
    '************************************
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim oTablaISR As CLS_TABLAS_IMPUESTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim ExcedenteBase As Double
        Dim ExcedenteBaseTasa As Double
        Dim Isr As Double
        Dim Base As Double
        Dim Dias As Double
        Dim Isr_Completo As Double
        Dim oPERIODO As CLS_PERIODO
        Dim TOTA_Anual As Double
        Dim TOTA_Mensual As Double

        Try


            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            With mCONCEPTOS
                Dias = gPARAMS02.DiasProyecta

                ' The settlement day count is DVIG + DVAC + DPEND, so those concepts must already
                ' be set.
                TOTA_Anual = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                TOTA_Mensual = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                If oPERIODO.IsMesFin Then
                    Base = mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total
                Else
                    If TOTA_Anual > 0 Then
                        ' Projection: a PGR1 of 6000 over 15 days with 30.4 projected days gives a
                        ' base of 12160. With no days, the base is zero.
                        Base = .Item("PGR1").Total / TOTA_Anual * Dias
                    Else
                        Base = 0
                    End If
                End If

                ' A captured PGR1 replaces the accumulated value and is always projected, even at
                ' month end.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    Base = .Item("PGR1").Total / TOTA_Anual * Dias
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    Base = .Item("PGR1").Total / TOTA_Anual * Dias
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    Base = .Item("PGR1").Total / TOTA_Anual * Dias
                End If

                oTablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Base)
                Dim oSUBSIDIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Base)
                Dim oCREDIT As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Base)


                ExcedenteBase = oTablaISR.LimiteInferior
                ExcedenteBaseTasa = oTablaISR.CuotaFija
                Isr = oTablaISR.Excedente / 100
                ' The tariff row supplies a lower limit, a fixed fee and a percentage on the
                ' excess. With a lower limit of 10000, a fee of 1000 and 20%, a base of 12160
                ' gives 2160 × 0.2 + 1000 = 1432, which is scaled back to 1432 / 30.4 × 15 ≈
                ' 706.58 for the settlement days.
                Isr_Completo = (((Base - ExcedenteBase) * Isr) + ExcedenteBaseTasa)
                .Item("IMP1").Total = (Isr_Completo / Dias) * (TOTA_Anual)


                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If


                ' SUBS is always zero in this method, so only CRED offsets the tax.
                .Item("SUBS").Total = 0

                'Asigna el subsidio total a pagar
                Dim oIMPUESTOS As CLS_TABLAS_IMPUESTOS = oCREDIT
                Dim CRED_Completo As Double = oIMPUESTOS.CuotaFija
                ' The credit row's fixed fee is scaled to the settlement days in the same way as
                ' the tax.
                .Item("CRED").Total = (CRED_Completo / Dias) * (TOTA_Anual)

                'Toma el Valor del credito capturado.
                '*****************************************
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If


                'VERIFICA SI EL SUBSIDIO TOTAL ES SUPERIOR AL ISR
                '************************************************
                Isr_Completo = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                If Isr_Completo > 0 Then
                    .Item("51").Total = Isr_Completo
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = Isr_Completo
                End If

                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' The 51A capture overrides the computed value without checking its Capturado
                ' flag.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_FIN_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Settlement tax is delegated to MOD_FUNCIONES.CalculaISRFiniquitoIncisoC. AplicaPagoSubs
    ''' comes from the settlement record in ProcesarCalculoFiniquito.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)

        Try


            MOD_FUNCIONES.CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The voucher deduction (53) mirrors the voucher perception 45 unless Cap1 is captured, so it
    ''' must run after p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Returns the savings fund (54B): a captured amount, or, when balance 54 exists, balances 54
    ''' and 54A plus twice contribution 42, less what 54B has already accumulated this year. For
    ''' example, 5000 + 5000 + 2 × 250 − 0 = 10500.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim oFondoAnua As Double = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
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
                ElseIf Not mSALDOS.Item("54") Is Nothing Then

                    .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + (mCONCEPTOS.Item("42").Total * 2) - oFondoAnua

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts general-illness incapacity days (DINCAP) in the cut window for the settlement, unless
    ''' Cap1 is captured. The count is only done when PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim DINCAP As Integer = 0
        Try
            If oCONCEPTOS("DINCAP").Capturado Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim SqlSelect As String
                Dim FechaInicio As Date
                Dim FechaFin As Date
                ' TipoCorteIncapacidades "A" selects the cut dates; any other value selects the
                ' payroll-period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicio = oPERIODO.FechaCorteInicial
                    FechaFin = oPERIODO.FechaCorteFinal
                Else
                    FechaInicio = oPERIODO.FechaInicial
                    FechaFin = oPERIODO.FechaFinal
                End If



                ' If the worker's last movement falls inside the window, counting starts there.
                If oTRABAJADOR.FechaUltimoMov >= FechaInicio And oTRABAJADOR.FechaUltimoMov <= FechaFin Then
                    FechaInicio = oTRABAJADOR.FechaUltimoMov
                End If


                ' Rows from the global absence table are matched by worker key (with quotes
                ' doubled), by date between the window limits written as dd/MM/yyyy text, and by
                ' type I.
                SqlSelect = "(cve146='" & Replace(oTRABAJADOR.Clave.Trim(), "'", "''") & "') and " & "(fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I')"
                Dim dtAFaltas() As DataRow
                dtAFaltas = gdtFALTAS.Select(SqlSelect)
                DINCAP = dtAFaltas.Length
                ' For categories starting with "S", 6 or more days are raised to 7. For example, 6
                ' becomes 7 and 5 stays 5.
                If Mid(oPERIODO.Categoria.Trim(), 1, 1) = "S" And DINCAP >= 6 Then DINCAP = 7
                oCONCEPTOS("DINCAP").Cap1 = DINCAP
                oCONCEPTOS("DINCAP").Total = DINCAP


            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets worked days (DVIG) net of vacation days (DVAC), so DVAC must be set first. A captured
    ''' or nonzero Cap1 is used as given.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim oPERIODO As CLS_PERIODO

        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing

        Try
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO

            oCONCEPTOS = mCONCEPTOS
            'DIAS CONFIANZA
            'SEPTIMOS DIAS CONFIANZA
            '*****************************************************************
            With oCONCEPTOS

                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then

                        ' For confidence pay at month end, non-SA workers are held to 15 days when
                        ' both the period and the worked days exceed the limits. With 20 worked
                        ' days, 3 of vacation and a 16-day period, DVIG is 15 − 3 = 12.
                        If oTRABAJADOR.TipoTrabajador.Trim <> "SA" And oPERIODO.IsMesFin Then
                            If oPERIODO.Dias >= 15 And oTRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If

                        Else
                            .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = oTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If

                ' DVIG is floored at zero when vacation days exceed worked days.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts absence days in the period's cut window into DAUS and subtracts them from DVIG.
    ''' Calling it twice subtracts twice, so it belongs after DVIG is set and should run once.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim oPERIODO As CLS_PERIODO

            Dim DAusent As Integer
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO

            Dim mes As Integer = oPERIODO.FechaCorteFinal.Month.ToString
            Dim ano As Integer = oPERIODO.FechaCorteFinal.Year.ToString

            mes -= 1
            If mes <= 0 Then
                mes = 12
                ano -= 1
            End If
            Dim FechaInicio As Date = CDate("23/" & mes & "/" & ano)

            Dim FechaFinal As Date = CDate("22/" & oPERIODO.FechaCorteFinal.Month.ToString & "/" & oPERIODO.FechaCorteFinal.Year.ToString)


            Dim dtAusentismos As DataTable = oTRABAJADOR.GetAusentismos()
            Dim SqlSelect As String

            If Not dtAusentismos Is Nothing Then
                ' Counted types are F, I, O, P, R, S and PE, between the cut dates. DAusent stays
                ' zero when the worker has no absence table.
                SqlSelect = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND" & " (fecha_ausentismo<=#" & Format(oPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                DAusent = dtAusentismos.Select(SqlSelect).Length
            End If

            With oCONCEPTOS

                .Item("DAUS").Total = 0
                .Item("DAUS").Total = DAusent

                'Descontar los dias de DAUS a DVIG
                '**************************************************
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets net pay TOTA to PERC − DEDU rounded to a whole unit, records the rounding in REDO and
    ''' adds REDO to DEDU, so PERC − DEDU matches TOTA. For example, 10234.56 becomes 10235 with a
    ''' REDO of −0.44. Math.Round rounds halves to even, so 10234.5 becomes 10234.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                Dim ZTOT As Double
                Dim Zresi As Double

                ZTOT = Math.Round(.Item("TOTA").Total, 0)
                Zresi = .Item("TOTA").Total - ZTOT
                Zresi = Math.Round(Zresi, 2)
                .Item("REDO").Total = Zresi
                .Item("TOTA").Total = ZTOT
                .Item("DEDU").Total += .Item("REDO").Total

            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Indemnity exemptions are delegated to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#Region "METODOS CALCULO Fe FINIQUITO"
    ''' <summary>
    ''' Runs the whole settlement in a fixed order on the shared collections. Each formula in this
    ''' class catches its own errors and lets the run continue. An exception that escapes a step
    ''' ends the remaining sequence at the handler below.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)

        Try
            ' Day-count concepts come first because later formulas read them.
            ' p_45_ValesDespensa_FIN reads DVIG and DVAC, and d_51_ISPT_FIN_ reads DVIG, DVAC and
            ' DPEND.
            Me.c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Adds pending days (05) to PGR1 before the aggregates are computed.
            Me.p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Me.p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_17B_FESTIVOTRABAJADOCAPTURADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_19A_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Must precede p_21_PRIMA_VACACIONAL_FIN_ (whose percentage mode reads 20A.Total) and
            ' p_45_ValesDespensa_FIN (which reads the DVAC written here).
            Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            Me.p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Me.p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


            Me.p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' The indemnity concepts are computed before c_EXENTOS_INDEMNIZACION_ so that they
            ' exist when exemptions are assigned.
            Me.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Me.p_39_COMPENSACION_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' 44 assigns EX44 and 44A adds to it, so swapping these two calls would discard the
            ' worker share's exemption.
            Me.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Me.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Me.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            Me.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Me.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            ' Perceptions are applied, then PERC, EXEN and PGR1 are aggregated. Tax and deductions
            ' below depend on these totals.
            Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Me.p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' With no positive perceptions, no deduction, tax, provision or closing total is
            ' computed in this run.
            If mCONCEPTOS("PERC").Total > 0 Then
                ' Retenciones del ISR de finiquitos
                '******************************************************************************************

                Me.fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

                Me.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

                Me.d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                Me.d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)


                Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                ' Runs after p_45_ValesDespensa_FIN, since it copies 45's Total when 53 is not
                ' captured.
                Me.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                Me.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Me.d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Me.d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_59A_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                Me.d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Me.d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' PERC and DEDU are recomputed after all deductions and provisions, so the final
                ' payment figures use the closing amounts.
                Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
#End Region
End Class
