' Computes the concepts of a worker's termination settlement: day counts, earnings with their
' exempt and taxable parts, income tax, other withholdings and the net total. The methods read and
' rewrite entries of one CLS_COLLECTION_CONCEPTOS keyed by short codes. They take rates and
' absence records from the global parameters in gPARAMS02 and from global tables such as gdtFALTAS
' and gdtINCAPACIDADES. ProcesarCalculoFiniquito calls them in a fixed order, so later steps find
' the days, amounts and accumulators that earlier steps wrote. Several entries, among them PGR1,
' PGR3, DVAC and EX44, are added to rather than set, so running a step twice or out of order
' changes the result.
Imports System.Windows.Forms
Imports CLS = Procnasa.v5
Imports SDK = Espirit_INVERT
Imports DB = MinetraCore.v5


Partial Public Class CLS_VALRERO_fin
  Inherits CLS_VALRERO

  ''' <summary>
  ''' Settlement formulas layered on CLS_VALRERO. Each method reads and writes concepts in the
  ''' shared collection by key. When Capturado is set, captured Cap1/Cap2/Cap3 values take
  ''' precedence over the formula. Where both are set, Gravado is Total minus Exento, and the
  ''' matching EX concept carries the exempt part. Every method catches all exceptions and shows a
  ''' message box, so a failure leaves the concepts partly updated and processing goes on.
  ''' </summary>
  Private OPERACION As String

  ''' <summary>
  ''' Pending days (DPEND) and their pay (05). DPEND is zeroed first. Only a captured, nonzero
  ''' DPEND.Cap1 recomputes DPEND and 05. In every other case DPEND ends at zero and 05 keeps the
  ''' Total it already had, which is still added to PGR1 and made fully taxable below.
  ''' </summary>
  Public Function _
    p_05_DiasPendientesFIN(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
    )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim PERIODO As CLS_PERIODO
    Dim CONCEPTO As CLS_CONCEPTO

    Try

      CONCEPTOS = mCONCEPTOS
      PERIODO = mPERIODO

      CONCEPTOS("DPEND").Total = 0
      If CONCEPTOS("DPEND").Capturado AndAlso CONCEPTOS("DPEND").Cap1 <> 0 Then
        CONCEPTOS("DPEND").Total = CONCEPTOS("DPEND").Cap1
        ' Periods whose category starts with "S" scale the captured days by 1.1666. For example,
        ' Cap1 = 6 gives 6.9996 days, and 05 becomes 6.9996 × SueldoDiario. Other categories use
        ' Cap1 unchanged. Cap1 of 05 is overwritten with the resulting day count.
        If Mid(PERIODO.Categoria, 1, 1) = "S" Then
          CONCEPTOS("DPEND").Total = CONCEPTOS("DPEND").Total * 1.1666
        End If
        CONCEPTOS("05").Cap1 = CONCEPTOS("DPEND").Total
        CONCEPTOS("05").Total = CONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
      End If

      ' PGR1 collects the taxable earnings of the run. Concept 05 has no exempt part, so its whole
      ' Total is added.
      CONCEPTOS("PGR1").Total += CONCEPTOS("05").Total
      CONCEPTOS("05").Exento = 0
      CONCEPTOS("05").Gravado = CONCEPTOS("05").Total - CONCEPTOS("05").Exento

    Catch ex As Exception
      MessageBox.Show("p_05_DiasPendientesFIN : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Overtime: 10 is double hours and 11 is triple hours, together with concepts 17 and 18, whose
  ''' exempt parts go to EX10, EX17 and EX18. Only captured concepts are recomputed. 10, 17 and 18
  ''' share one exempt ceiling: 17 may use only what EX10 left, and 18 only what EX10 and EX17 left.
  ''' The three blocks must therefore stay in this order.
  ''' </summary>
  Public Function _
    p_10_HORAS_EXTRAS_FIN(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION
    )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim TRABAJADOR As CLS_TRABAJADOR
    Dim VALOR_DOBLE, HRS_DOBLES, HRS_TRIPLES, HRS_DOBLES_CALCULO As Double
    Dim CONCEPTO As CLS_CONCEPTO
    Dim FACTOR_DOBLE As Integer

    Try

      CONCEPTOS = mCONCEPTOS
      TRABAJADOR = mTRABAJADOR
      ' Only 10, 11 and EX10 start from zero on each call. 17, 18, EX17 and EX18 are not reset
      ' here, so uncaptured ones keep the values they had.
      CONCEPTOS("10").Total = 0
      CONCEPTOS("11").Total = 0
      CONCEPTOS("EX10").Total = 0
      ' FACTOR_DOBLE doubles the exempt ceiling once 10.Cap1 reaches 9 hours. It is taken from
      ' concept 10 alone and reused for 17 and 18.
      FACTOR_DOBLE = IIf(CONCEPTOS("10").Cap1 < 9, 1, 2)

      If CONCEPTOS("10").Capturado Then
        ' Cap1 is hours paid at twice the hourly wage (daily wage / 8). Cap2 is a ready-made
        ' amount. If both or neither are nonzero, Total stays at the zero set above. Example:
        ' daily wage 400 and Cap1 = 4 give 400 / 8 × 2 × 4 = 400.
        If CONCEPTOS("10").Cap1 <> 0 And CONCEPTOS("10").Cap2 = 0 Then
          CONCEPTOS("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * CONCEPTOS("10").Cap1
        End If
        If CONCEPTOS("10").Cap1 = 0 And CONCEPTOS("10").Cap2 <> 0 Then
          CONCEPTOS("10").Total = CONCEPTOS("10").Cap2
        End If
        ' The ceiling is five daily UMA or five daily minimum wages, chosen by Exento_UMA, times
        ' FACTOR_DOBLE. With a minimum wage of 200 and Cap1 under 9, the ceiling is 1000.
        VALOR_DOBLE = IIf(CONCEPTOS("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FACTOR_DOBLE
        ' Workers at or below the minimum wage have the whole amount exempt, and nothing goes to
        ' PGR1. Otherwise half the amount is exempt up to the ceiling. For 400 the half is 200 ≤
        ' 1000, so EX10 = 200 and PGR1 grows by the other 200. For 3000 the half is 1500 > 1000,
        ' so 1000 is exempt and 2000 goes to PGR1.
        If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
          CONCEPTOS("EX10").Total = CONCEPTOS("10").Total
          CONCEPTOS("10").Exento = CONCEPTOS("10").Total
          CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
        ElseIf (CONCEPTOS("10").Total / 2) <= VALOR_DOBLE Then
          CONCEPTOS("EX10").Total = (CONCEPTOS("10").Total / 2)
          CONCEPTOS("PGR1").Total += (CONCEPTOS("10").Total / 2)
          CONCEPTOS("10").Exento = (CONCEPTOS("10").Total / 2)
          CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
        Else
          CONCEPTOS("EX10").Total = VALOR_DOBLE
          CONCEPTOS("PGR1").Total += (CONCEPTOS("10").Total - VALOR_DOBLE)
          CONCEPTOS("10").Exento = VALOR_DOBLE
          CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
        End If
      End If
      If CONCEPTOS("11").Capturado Then
        ' Triple hours are never exempt. Each hour pays daily / 8 × 3, and the whole amount is
        ' added to PGR1. Cap2 is not read for 11.
        CONCEPTOS("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * CONCEPTOS("11").Cap1
        CONCEPTOS("PGR1").Total += CONCEPTOS("11").Total
        CONCEPTOS("11").Exento = 0
        CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento
      End If

      If CONCEPTOS("17").Capturado Then
        ' 17 counts days, not hours: Cap1 days at twice the daily wage, or Cap2 as an amount. If
        ' both or neither are set, the prior Total remains.
        If CONCEPTOS("17").Cap1 <> 0 And CONCEPTOS("17").Cap2 = 0 Then
          CONCEPTOS("17").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS("17").Cap1
        End If
        If CONCEPTOS("17").Cap1 = 0 And CONCEPTOS("17").Cap2 <> 0 Then
          CONCEPTOS("17").Total = CONCEPTOS("17").Cap2
        End If
        VALOR_DOBLE = IIf(CONCEPTOS("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FACTOR_DOBLE
        If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
          CONCEPTOS("EX17").Total = CONCEPTOS("17").Total
          CONCEPTOS("17").Exento = CONCEPTOS("17").Total
          CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
        ElseIf (CONCEPTOS("17").Total / 2 + CONCEPTOS("EX10").Total) <= VALOR_DOBLE Then
          CONCEPTOS("EX17").Total = (CONCEPTOS("17").Total / 2)
          CONCEPTOS("PGR1").Total += (CONCEPTOS("17").Total / 2)
          CONCEPTOS("17").Exento = (CONCEPTOS("17").Total / 2)
          CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
        Else
          CONCEPTOS("EX17").Total = (VALOR_DOBLE - CONCEPTOS("EX10").Total)
          CONCEPTOS("PGR1").Total += (CONCEPTOS("17").Total - CONCEPTOS("EX17").Total)
          CONCEPTOS("17").Exento = (VALOR_DOBLE - CONCEPTOS("EX10").Total)
          CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
        End If
      End If
      If CONCEPTOS("18").Capturado Then
        If CONCEPTOS("18").Cap1 <> 0 And CONCEPTOS("18").Cap2 = 0 Then
          CONCEPTOS("18").Total = TRABAJADOR.SueldoDiario * 2 * CONCEPTOS("18").Cap1
        End If
        If CONCEPTOS("18").Cap1 = 0 And CONCEPTOS("18").Cap2 <> 0 Then
          CONCEPTOS("18").Total = CONCEPTOS("18").Cap2
        End If
        VALOR_DOBLE = IIf(CONCEPTOS("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * FACTOR_DOBLE
        If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
          CONCEPTOS("EX18").Total = CONCEPTOS("18").Total
          CONCEPTOS("18").Exento = CONCEPTOS("18").Total
          CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
        Else
          ' 18 draws on whatever EX10 and EX17 left of the ceiling. EX17 is read as it currently
          ' stands in the collection.
          If (CONCEPTOS("18").Total / 2 + CONCEPTOS("EX10").Total + CONCEPTOS("EX17").Total) <= VALOR_DOBLE Then
            CONCEPTOS("EX18").Total = (CONCEPTOS("18").Total / 2)
            CONCEPTOS("PGR1").Total += (CONCEPTOS("18").Total / 2)
            CONCEPTOS("18").Exento = (CONCEPTOS("18").Total / 2)
            CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
          Else
            CONCEPTOS("EX18").Total = (VALOR_DOBLE - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total)
            CONCEPTOS("PGR1").Total += (CONCEPTOS("18").Total - CONCEPTOS("EX18").Total)
            CONCEPTOS("18").Exento = (VALOR_DOBLE - CONCEPTOS("EX10").Total - CONCEPTOS("EX17").Total)
            CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
          End If
          ' When EX10 and EX17 already exceed the ceiling, the subtraction goes negative, and EX18
          ' is then set to zero.
          If CONCEPTOS("EX18").Total <= 0 Then
            CONCEPTOS("EX18").Total = 0
          End If
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Proportional vacation pay (20A) and its vacation premium (21), including the 21 exemption.
  ''' DVAC is added to, not set. p_21_PRIMA_VACACIONAL_FIN_ runs later in ProcesarCalculoFiniquito.
  ''' It reads 20A.Cap1 and rewrites 21 and EX21, but adds nothing to PGR1, so the taxable premium
  ''' added to PGR1 here is not repeated there.
  ''' </summary>
  Public Function _
    p_20A_VacacionesProporcion(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
    )
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim PERIODO As CLS_PERIODO
    Dim ANUALES As CLS_COLLECTION_CONCEPTOS
    Dim PROPORCION_VACACIONES, PAGO_PR_VACACIONAL, VACACIONES_PROPORCION, DIAS, DIAS_VAC, VACACIONES_PAGAR, VACAPAGAR, DIAS_AT As Double
    Dim DIAS_O As Integer
    Dim CONCEPTO As CLS_CONCEPTO
    Dim ULTIMOANIVERSARIO, FECHALIMITE As Date


    TRABAJADOR = mTRABAJADOR
    CONCEPTOS = mCONCEPTOS
    PERIODO = mPERIODO
    ANUALES = mANUALES

    Try

      ' The absence window starts on January 1 of the leaving date's year, or on the hire date
      ' if that is later.
      Dim FECHAINICIOANIO As Date = CDate("01/01/" + mFINIQUITO.FechaBaja.Year.ToString)
      If mFINIQUITO.FechaIngreso >= FECHAINICIOANIO Then FECHAINICIOANIO = mFINIQUITO.FechaIngreso


      Dim OTRO_MOTIVO As String
      Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos()
      Dim DIAS_INJUSTAS As Integer = 0, DIAS_INJUST As Integer = 0

      If (Not dtAusentismos Is Nothing) Then
        OTRO_MOTIVO = "(fecha_ausentismo>=#" & Format(FECHAINICIOANIO, "MM/dd/yyyy") & "#) " &
                      "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " &
                      "AND (tipo_ausentismo IN ('F','P','X','S'))"
        DIAS_INJUSTAS = dtAusentismos.Select(OTRO_MOTIVO).Length

        OTRO_MOTIVO = "(fecha_ausentismo>=#" & Format(FECHAINICIOANIO, "MM/dd/yyyy") & "#) " &
                      "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " &
                      "AND (tipo_ausentismo IN ('I'))"
        DIAS_INJUST = dtAusentismos.Select(OTRO_MOTIVO).Length
      End If


      ' Captured 20A: Cap2 is an amount and Cap1 is days. If both are nonzero, no branch matches,
      ' so 20A.Total keeps its prior value and is still added to PGR1 below.
      If CONCEPTOS("20A").Capturado Then
        If CONCEPTOS("20A").Cap2 <> 0 And CONCEPTOS("20A").Cap1 = 0 Then
          CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap2
        ElseIf CONCEPTOS("20A").Cap1 <> 0 And CONCEPTOS("20A").Cap2 = 0 Then
          CONCEPTOS("20A").Total = CONCEPTOS("20A").Cap1 * TRABAJADOR.SueldoDiario
          ' The captured days feed DVAC and become the premium's day count in 21.Cap1.
          CONCEPTOS("DVAC").Total += CONCEPTOS("20A").Cap1
          CONCEPTOS("21").Cap1 = CONCEPTOS("20A").Cap1
        ElseIf CONCEPTOS("20A").Cap1 = 0 And CONCEPTOS("20A").Cap2 = 0 Then
          CONCEPTOS("20A").Total = 0
          CONCEPTOS("DVAC").Total = 0
          CONCEPTOS("21").Cap1 = 0
        End If

        ' 20A is wholly taxable, so its full Total joins PGR1.
        CONCEPTOS("PGR1").Total += CONCEPTOS("20A").Total
        CONCEPTOS("20A").Exento = 0
        CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento

        ' The premium is the 20A amount times f_pvaca percent. For example, 20A = 1500 with
        ' f_pvaca = 25 gives 375. A zero 20A Total leaves 21 untouched.
        If CONCEPTOS("20A").Total <> 0 Then
          CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
          CONCEPTOS("21").Total = CONCEPTOS("20A").Total * (TRABAJADOR.f_pvaca / 100)
        End If

      Else

        ' EXTRA settlements get no computed vacation pay. 20A and 21 keep their prior values, but
        ' the 21 exemption below still runs on whatever 21 holds.
        If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

          Dim PORCENTAGE_ANUAL As Double = 0

          ' The count starts at the latest anniversary from fnUltimoAniversario. When the leaving
          ' date precedes that anniversary, the count starts one year earlier. Days are inclusive:
          ' an anniversary 30 days before the leaving date gives 31.
          ULTIMOANIVERSARIO = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
          If mFINIQUITO.FechaBaja < ULTIMOANIVERSARIO Then ULTIMOANIVERSARIO = DateAdd(DateInterval.Year, -1, ULTIMOANIVERSARIO)
          DIAS_O = DateDiff(DateInterval.Day,
                            ULTIMOANIVERSARIO,
                            mFINIQUITO.FechaBaja) + 1

          ' A positive Dias_AntiguedadVig replaces the computed span entirely, before absences are
          ' subtracted.
          If TRABAJADOR.Dias_AntiguedadVig > 0 Then
            DIAS_O = TRABAJADOR.Dias_AntiguedadVig
          End If


          If (TRABAJADOR.TipoFactor <> "CE" And TRABAJADOR.TipoFactor <> "SA" And TRABAJADOR.TipoFactor <> "SE" And TRABAJADOR.TipoFactor <> "CH") Then
            If (PERIODO.TipoNomina = "3" Or PERIODO.TipoNomina = "5" Or PERIODO.TipoNomina = "6") Then
              DIAS_O = DIAS_O - (DIAS_INJUSTAS + DIAS_INJUST)
            End If
          Else
            DIAS_O = DIAS_O - DIAS_INJUSTAS
          End If


          ' Earned days = yearly entitlement / 365 × days counted. Example: 12 days a year over
          ' 146 days gives 4.8 days, which pays 1440 at a daily wage of 300, all taxable.
          PROPORCION_VACACIONES = TRABAJADOR.PrestacionVacaciones / 365
          DIAS_AT = PROPORCION_VACACIONES * DIAS_O
          PORCENTAGE_ANUAL += DIAS_AT
          VACACIONES_PAGAR = PORCENTAGE_ANUAL * TRABAJADOR.SueldoDiario
          PAGO_PR_VACACIONAL = CONCEPTOS("20A").Total * (TRABAJADOR.PrestacionPrimaVacacional / 100)

          ' Cap1 keeps the fractional days. The premium here and
          ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_ both read it.
          CONCEPTOS("DVAC").Total += PORCENTAGE_ANUAL
          CONCEPTOS("20A").Cap1 = PORCENTAGE_ANUAL
          CONCEPTOS("20A").Total = VACACIONES_PAGAR
          CONCEPTOS("PGR1").Total += VACACIONES_PAGAR
          CONCEPTOS("20A").Exento = 0
          CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total - CONCEPTOS("20A").Exento


          ' For captured 21, Cap1 (days at f_pvaca percent) wins over Cap2 (a percent applied to
          ' the days just earned), which wins over Cap3 (an amount). Uncaptured 21 uses the days
          ' just earned: 4.8 × 300 × 25% = 360.
          If CONCEPTOS("21").Capturado Then
            If CONCEPTOS("21").Cap1 <> 0 Then
              CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
              CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca

            ElseIf CONCEPTOS("21").Cap2 <> 0 Then
              CONCEPTOS("21").Total = PORCENTAGE_ANUAL * TRABAJADOR.SueldoDiario * (CONCEPTOS("21").Cap2 / 100)

            ElseIf CONCEPTOS("21").Cap3 <> 0 Then
              CONCEPTOS("21").Total = CONCEPTOS("21").Cap3
            End If
          Else
            CONCEPTOS("21").Cap1 = PORCENTAGE_ANUAL
            CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
            CONCEPTOS("21").Total = PORCENTAGE_ANUAL * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
          End If

        End If

      End If


      ' The premium's exemption ceiling is 15 daily UMA or 15 daily minimum wages. When the year's
      ' accumulations are supplied, the amount EX21 already used this year is subtracted, except
      ' in a period that starts the year. Example: ceiling 1500, 1200 already used and a premium
      ' of 360 give 300 exempt, and 60 is added to PGR1. Without accumulations the full ceiling
      ' applies.
      If CONCEPTOS("21").Total > 0 Then
        Dim X15UMAS, PRIMA_PAGADA_EXENTA As Double
        X15UMAS = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

        If ANUALES IsNot Nothing Then
          CONCEPTO = ANUALES("EX21")
          If PERIODO.IsAnioInicio Then
            PRIMA_PAGADA_EXENTA = X15UMAS
          Else
            PRIMA_PAGADA_EXENTA = X15UMAS - CONCEPTO.AcumuladoAnual
          End If
          If PRIMA_PAGADA_EXENTA < 0 Then PRIMA_PAGADA_EXENTA = 0
          ' The test is strictly greater. A remaining ceiling equal to the premium takes the other
          ' branch, which produces the same exempt amount.
          If PRIMA_PAGADA_EXENTA > CONCEPTOS("21").Total Then  'ESTE CUADRANDO.
            CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
            CONCEPTOS("21").Exento = CONCEPTOS("21").Total
            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
          Else
            CONCEPTOS("EX21").Total = PRIMA_PAGADA_EXENTA
            CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - PRIMA_PAGADA_EXENTA)
            CONCEPTOS("21").Exento = PRIMA_PAGADA_EXENTA
            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
          End If
        Else
          If CONCEPTOS("21").Total > X15UMAS Then
            CONCEPTOS("EX21").Total = X15UMAS
            CONCEPTOS("PGR1").Total += (CONCEPTOS("21").Total - X15UMAS)
            CONCEPTOS("21").Exento = X15UMAS
            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
          Else
            CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
            CONCEPTOS("21").Exento = CONCEPTOS("21").Total
            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
          End If
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Payout of the worker's remaining vacation balance (20B). Captured 20B uses Cap1 as days.
  ''' Otherwise the settlement's PagaVac must be exactly "SI". The first gdtVACACIONESSALDOS row for
  ''' the worker then supplies SALDO, PRESTACION and DURACION. The amount is days × daily wage,
  ''' wholly taxable, and is not added to PGR1 here.
  ''' </summary>
  Public Function _
    p_20B_LiqSaldoVacaciones(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
    )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim TRABAJADOR As CLS_TRABAJADORc
    ' These locals are Integers, so a fractional SALDO or captured Cap1 is rounded to whole days
    ' on assignment.
    Dim PAGO_VACACIONES, PRESTACION, DURACION As Integer
    Dim dr() As DataRow


    Try

      CONCEPTOS = mCONCEPTOS
      TRABAJADOR = mTRABAJADOR


      PAGO_VACACIONES = 0
      PRESTACION = 0
      DURACION = 0

      If CONCEPTOS("20B").Capturado Then
        PAGO_VACACIONES = CONCEPTOS("20B").Cap1
      Else
        If mFINIQUITO.PagaVac = "SI" Then
          dr = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
          If dr.Length > 0 Then
            PAGO_VACACIONES = dr(0)("SALDO")
            PRESTACION = dr(0)("PRESTACION")
            DURACION = dr(0)("DURACION")

            CONCEPTOS("20B").Cap1 = PAGO_VACACIONES
            CONCEPTOS("20B").Cap2 = PRESTACION
            CONCEPTOS("20B").Cap3 = DURACION
          End If
        End If
      End If

      ' Cap1 to Cap3 are always rewritten from the locals. A captured 20B therefore ends with Cap2
      ' and Cap3 at zero, and a worker with no balance row ends with all three at zero. Example:
      ' SALDO = 6 at 300 a day gives 1800.
      CONCEPTOS("20B").Cap1 = PAGO_VACACIONES
      CONCEPTOS("20B").Cap2 = PRESTACION
      CONCEPTOS("20B").Cap3 = DURACION

      CONCEPTOS("20B").Total = PAGO_VACACIONES * TRABAJADOR.SueldoDiario
      CONCEPTOS("20B").Exento = 0
      CONCEPTOS("20B").Gravado = CONCEPTOS("20B").Total

    Catch ex As Exception
      MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Vacation premium (21) for the settlement. Captured 21 is checked in this order: all three Cap
  ''' values zero gives zero; otherwise Cap3 as an amount; then Cap1 days × daily wage × f_pvaca%;
  ''' then Cap2 as a percent of the 20 plus 20A totals. Its exemption is the plain 15-UMA or
  ''' 15-minimum-wage ceiling, without subtracting what was exempted earlier in the year. Nothing
  ''' here adds to PGR1.
  ''' </summary>
  Public Function _
     p_21_PRIMA_VACACIONAL_FIN_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
      )
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim PERIODO As CLS_PERIODO
    Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS

    Try

      CONCEPTOS = mCONCEPTOS
      TRABAJADOR = mTRABAJADOR
      PERIODO = mPERIODO
      CONCEPTOSANUALES = mCONCEPTOSANUALES

      If CONCEPTOS("21").Capturado Then

        If (CONCEPTOS("21").Cap1 = 0 And CONCEPTOS("21").Cap2 = 0 And CONCEPTOS("21").Cap3 = 0) Then
          CONCEPTOS("21").Total = 0
          CONCEPTOS("21").Cap2 = 0
        ElseIf CONCEPTOS("21").Cap3 <> 0 Then
          CONCEPTOS("21").Total = CONCEPTOS("21").Cap3
        ElseIf CONCEPTOS("21").Cap1 <> 0 Then
          CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
          CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
        ElseIf CONCEPTOS("21").Cap2 <> 0 Then
          ' Example: a 20 total of 600, a 20A total of 1440 and Cap2 = 25 give 2040 × 0.25 = 510.
          CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (CONCEPTOS("21").Cap2 / 100)
        End If

        Dim X15UMAS As Double
        X15UMAS = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
        ' Example: a ceiling of 1500 and a premium of 2000 give 1500 exempt and 500 taxable.
        If CONCEPTOS("21").Total > X15UMAS Then
          CONCEPTOS("EX21").Total = X15UMAS
          CONCEPTOS("21").Exento = X15UMAS
          CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
        Else
          CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
          CONCEPTOS("21").Exento = CONCEPTOS("21").Total
          CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
        End If

      Else

        ' For non-EXTRA settlements, the uncaptured premium is handed to the proportional routine.
        ' For EXTRA settlements, 21 keeps what earlier steps left.
        If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then

          If CONCEPTOS("21").Capturado Then
            CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
            p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
          Else

            p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

          End If

        End If

      End If

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Computes the uncaptured premium from the vacation days that p_20A_VacacionesProporcion stored
  ''' in 20A.Cap1, so it must run after that method. With no such days it falls back to f_pvaca
  ''' percent of the 20 and 20A totals and records that base in Cap3. The exemption uses the year's
  ''' remaining ceiling the same way p_20A does, but no taxable excess is added to PGR1 here.
  ''' </summary>
  Public Function _
     p_21_PRIMA_VACACIONAL_PROPORCIONAL_FIN_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
      )
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim PERIODO As CLS_PERIODO
    Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS

    Try

      CONCEPTOS = mCONCEPTOS
      TRABAJADOR = mTRABAJADOR
      PERIODO = mPERIODO
      CONCEPTOSANUALES = mCONCEPTOSANUALES

      Dim X15UMAS As Double
      X15UMAS = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
      Dim VACACIONES_PRIMAS_PROPORCION As Double = CONCEPTOS("20A").Cap1

      ' Example: 4.8 days × 300 × 25% = 360, with Cap1 = 4.8, Cap2 = 25 and Cap3 = 0.
      If VACACIONES_PRIMAS_PROPORCION <> 0 Then
        CONCEPTOS("21").Total = VACACIONES_PRIMAS_PROPORCION * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
        CONCEPTOS("21").Cap1 = VACACIONES_PRIMAS_PROPORCION
        CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
        CONCEPTOS("21").Cap3 = 0
      Else
        CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (TRABAJADOR.f_pvaca / 100)
        CONCEPTOS("21").Cap1 = 0
        CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca
        CONCEPTOS("21").Cap3 = CONCEPTOS("20").Total + CONCEPTOS("20A").Total
      End If


      ' Without the year's accumulations, the branch at the end applies the full ceiling instead.
      If CONCEPTOSANUALES IsNot Nothing Then
        Dim CONCEPTO As CLS_CONCEPTO
        CONCEPTO = CONCEPTOSANUALES("EX21")

        Dim PRIMA_PAGADA_EXENTA As Double

        If PERIODO.IsAnioInicio Then
          PRIMA_PAGADA_EXENTA = X15UMAS
        Else
          PRIMA_PAGADA_EXENTA = X15UMAS - CONCEPTO.AcumuladoAnual
        End If

        If PRIMA_PAGADA_EXENTA < 0 Then PRIMA_PAGADA_EXENTA = 0

        ' Three outcomes. A ceiling above the premium makes it all exempt. A positive ceiling at
        ' or below it makes the exempt part equal to the ceiling. A used-up ceiling leaves nothing
        ' exempt and the whole premium taxable.
        If PRIMA_PAGADA_EXENTA > CONCEPTOS("21").Total Then  'ESTE CUADRANDO.
          CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
          CONCEPTOS("21").Exento = CONCEPTOS("21").Total
          CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
        ElseIf PRIMA_PAGADA_EXENTA > 0 Then
          CONCEPTOS("EX21").Total = PRIMA_PAGADA_EXENTA
          CONCEPTOS("21").Exento = PRIMA_PAGADA_EXENTA
          CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
        Else
          CONCEPTOS("EX21").Total = 0
          CONCEPTOS("21").Exento = 0
          CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
        End If
      Else
        ' With no accumulations the full ceiling applies. A zero or negative premium falls to the
        ' else branch and is copied to EX21 unchanged.
        If CONCEPTOS("21").Total > X15UMAS And CONCEPTOS("21").Total > 0 Then
          CONCEPTOS("EX21").Total = X15UMAS
          CONCEPTOS("21").Exento = X15UMAS
          CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
        Else
          CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
          CONCEPTOS("21").Exento = CONCEPTOS("21").Total
          CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Proportional year-end bonus (30). Captured 30 uses Cap1 days at the daily wage or Cap2 as an
  ''' amount. Otherwise, except for "EXTRA" settlements, the yearly bonus days accrue over the
  ''' days from January 1 of the leaving year (or the hire date) to the leaving date. The amount
  ''' is not added to PGR1 here.
  ''' </summary>
  Public Function _
     p_30_AguinaldoProporcion(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
      )
    Dim TRABAJADOR As CLS_TRABAJADOR
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim PAGO_AGUINALDOS_ANUAL As Double
    Dim DIAS_AU, DIAS As Integer
    Dim FECHA_INICIO_ANIO As Date
    Dim PROPORCION_AGUINALDO, AGUIT, AGUIDPRO, EXE30 As Double
    Dim dr() As DataRow

    Try

      CONCEPTOS = mCONCEPTOS
      TRABAJADOR = mTRABAJADOR


      ' Captured: Cap1 days at the daily wage take precedence over a Cap2 amount. Both zero gives
      ' zero.
      If CONCEPTOS("30").Capturado Then
        If CONCEPTOS("30").Cap1 <> 0 Then
          CONCEPTOS("30").Total = CONCEPTOS("30").Cap1 * TRABAJADOR.SueldoDiario
        ElseIf CONCEPTOS("30").Cap2 <> 0 Then
          CONCEPTOS("30").Total = CONCEPTOS("30").Cap2
        Else
          CONCEPTOS("30").Total = 0
        End If
      Else

        If mFINIQUITO.ClaveFiniquito.Trim <> "EXTRA" Then
          ' Day and month are both 01, so this text parses to January 1 whether the culture reads
          ' the day or the month first.
          FECHA_INICIO_ANIO = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

          If mFINIQUITO.FechaIngreso >= FECHA_INICIO_ANIO Then FECHA_INICIO_ANIO = mFINIQUITO.FechaIngreso

          Dim OTRO_MOTIVO As String
          Dim DIAS_INJUSTAS As Integer = 0
          Dim dtAusentismos As DataTable = TRABAJADOR.GetAusentismos()
          ' Only F, P, X and S absences inside the window reduce the days. Each matching row
          ' counts as one day.
          If (Not dtAusentismos Is Nothing) Then
            OTRO_MOTIVO = "(fecha_ausentismo>=#" & Format(FECHA_INICIO_ANIO, "MM/dd/yyyy") & "#) " &
                          "AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) " &
                          "AND (tipo_ausentismo IN ('F','P','X','S'))"
            DIAS_INJUSTAS = dtAusentismos.Select(OTRO_MOTIVO).Length
          End If

          Dim DIASINCAP As Integer = 0
          Dim CRITERIO As String
          If Not gdtINCAPACIDADES Is Nothing Then
            CRITERIO = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & Format(FECHA_INICIO_ANIO, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
            dr = gdtINCAPACIDADES.Select(CRITERIO)
            DIASINCAP = dr.Length
          End If

          ' The span is inclusive, minus those absences. Example: 73 days with no absences and 15
          ' bonus days a year give 15 / 365 × 73 = 3 days, which is 900 at 300 a day. Cap1 keeps
          ' the days and Total the amount.
          DIAS_AU = DateDiff(DateInterval.Day,
                             FECHA_INICIO_ANIO,
                             mFINIQUITO.FechaBaja) + 1 - DIAS_INJUSTAS
          PROPORCION_AGUINALDO = TRABAJADOR.PrestacionAguinaldo / 365
          DIAS = DIAS_AU
          PAGO_AGUINALDOS_ANUAL = PROPORCION_AGUINALDO * DIAS * TRABAJADOR.SueldoDiario


          CONCEPTOS("30").Cap1 = PROPORCION_AGUINALDO * DIAS
          CONCEPTOS("30").Total = PAGO_AGUINALDOS_ANUAL

        End If

      End If

      ' The exempt ceiling is 30 daily UMA or 30 daily minimum wages, less what EX30 already
      ' exempted this year, floored at zero.
      EXE30 = IIf(CONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
      EXE30 -= mANUALES("EX30").AcumuladoAnual
      EXE30 = IIf(EXE30 < 0, 0, EXE30)

      ' Example: ceiling 3000 with 2500 already used leaves 500. A bonus of 900 then gives 500
      ' exempt and 400 taxable. A ceiling of zero leaves the whole bonus taxable.
      If CONCEPTOS("30").Total > EXE30 And (EXE30) > 0 Then
        CONCEPTOS("EX30").Total = EXE30
        CONCEPTOS("30").Exento = EXE30
        CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
      ElseIf CONCEPTOS("30").Total <= EXE30 And (EXE30) > 0 Then
        CONCEPTOS("EX30").Total = CONCEPTOS("30").Total
        CONCEPTOS("30").Exento = CONCEPTOS("30").Total
        CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
      ElseIf (EXE30) = 0 Then
        CONCEPTOS("EX30").Total = 0
        CONCEPTOS("30").Exento = 0
        CONCEPTOS("30").Gravado = CONCEPTOS("30").Total - CONCEPTOS("30").Exento
      End If

    Catch ex As Exception
      MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Severance indemnity (32). The settlement key F05 switches the daily rate from SueldoDiario to
  ''' the 32 entry's own Cap3 and ignores the Capturado flag. Otherwise, a captured 32 takes Cap1
  ''' days at the daily wage, else Cap2, else Cap3 as an amount. No exempt split is made here;
  ''' c_EXENTOS_INDEMNIZACION_ handles it later.
  ''' </summary>
  Public Function _
     p_32_Indemnizacion(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
      )
    Dim CONCEPTO As CLS_CONCEPTO

    Try

      CONCEPTO = mCONCEPTOS("32")

      ' F05 never uses the captured values, even when the flag is set.
      If CONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
        If CONCEPTO.Cap1 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
        ElseIf CONCEPTO.Cap2 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap2
        ElseIf CONCEPTO.Cap3 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap3
        Else
          CONCEPTO.Total = 0
        End If
      ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
        ' Uncaptured values come from the settlement, and the first nonzero wins: AntiguedadMonto,
        ' then IndemnizacionMeses, then IndeminizacionDias, then AntiguedadDias. If all are zero,
        ' Total is left untouched. A fixed amount is converted back to days for Cap1: 27000 at 300
        ' a day gives 90.
        If mFINIQUITO.AntiguedadMonto <> 0 Then
          CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
          CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
          CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
          CONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
          CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
          CONCEPTO.Total = (mFINIQUITO.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
          CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
          CONCEPTO.Total = (mFINIQUITO.AntiguedadDias) * mTRABAJADOR.SueldoDiario
        End If
      Else

        ' Under F05, Cap3 supplies both the daily rate and, for AntiguedadMonto, the divisor that
        ' turns the amount into days.
        If mFINIQUITO.AntiguedadMonto <> 0 Then
          CONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / CONCEPTO.Cap3
          CONCEPTO.Total = mFINIQUITO.AntiguedadMonto
        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
          CONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
          CONCEPTO.Total = (mFINIQUITO.IndemnizacionMeses * 30) * CONCEPTO.Cap3
        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
          CONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
          CONCEPTO.Total = (mFINIQUITO.IndeminizacionDias) * CONCEPTO.Cap3
        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
          CONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
          CONCEPTO.Total = (mFINIQUITO.AntiguedadDias) * CONCEPTO.Cap3
        End If

      End If

    Catch ex As Exception
      MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Twenty-days-per-year indemnity (32A). Captured 32A takes Cap1 or Cap2 as an amount.
  ''' Otherwise days = AntiguedadDias / 365 × 20. For example, 1095 days are 3 years, so 60 days,
  ''' which at 300 is 18000. The whole amount is taxable here and goes into PGR3, not PGR1.
  ''' </summary>
  Public Function _
    p_32A_INDEMNIZACION_20_DIAS_AÑO_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
      )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim PRIMA, X20UMAS, PAGO_INDEMNIZACION_WORDK, PAGO_INDEMNIZACION_IMSS As Double

    Try

      CONCEPTOS = mCONCEPTOS
      TRABAJADOR = mTRABAJADOR
      X20UMAS = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


      ' Captured: Cap1 is taken as an amount, not as days, ahead of Cap2.
      If mCONCEPTOS("32A").Capturado Then

        If mCONCEPTOS("32A").Cap1 <> 0 Then
          mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap1
        ElseIf mCONCEPTOS("32A").Cap2 <> 0 Then
          mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
        Else
          mCONCEPTOS("32A").Total = 0
        End If
      Else
        ' Cap1 and Total are built from the same product, so in this branch Total is always Cap1 ×
        ' SueldoDiario.
        mCONCEPTOS("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (TRABAJADOR.Antiguedad * 365)
        mCONCEPTOS("32A").Total = TRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (TRABAJADOR.Antiguedad * 365)
      End If


      ' PGR3 is added to, so a second call in the same run would count 32A twice.
      CONCEPTOS("PGR3").Total += CONCEPTOS("32A").Total
      mCONCEPTOS("32A").Exento = 0
      mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento

    Catch ex As Exception
      MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Retirement gratuity (32B). Only a captured Cap1 sets Total. Otherwise Total is left untouched,
  ''' and no exempt, taxable or PGR split is made here.
  ''' </summary>
  Public Function _
    p_32B_GRATIF_RETIRO_FIN_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

    Try

      CONCEPTOS = mCONCEPTOS

      If CONCEPTOS("32B").Capturado Then
        CONCEPTOS("32B").Total = CONCEPTOS("32B").Cap1
      End If

    Catch ex As Exception
      MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Seniority premium (33). The daily base is SueldoDiario capped at twice the daily UMA or twice
  ''' the daily minimum wage; AplicaUma "SI" picks UMA. Captured Cap1 is days at that base;
  ''' otherwise Cap2 is an amount.
  ''' </summary>
  Public Function _
    p_33_PRIMA_ANTIGUEDAD_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO
      )

    Try

      Dim FONU_MUERTE As Double
      FONU_MUERTE = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

      ' Example of the cap: UMA 100 and wage 300 give a base of 200, since 300 exceeds 2 × 100. A
      ' wage of 150 is used as is.
      If mCONCEPTOS("33").Capturado Then
        If mCONCEPTOS("33").Cap1 <> 0 Then
          If mTRABAJADOR.SueldoDiario > (FONU_MUERTE * 2) Then
            mCONCEPTOS("33").Total = (mCONCEPTOS("33").Cap1) * (FONU_MUERTE * 2)
          Else
            mCONCEPTOS("33").Total = (mCONCEPTOS("33").Cap1) * mTRABAJADOR.SueldoDiario
          End If
        ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
          mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
        Else
          mCONCEPTOS("33").Total = 0
        End If
      Else
        ' Uncaptured, the premium is paid only when Antiguedad is at least 15: base ×
        ' PrimaAntiguedad × Antiguedad, with Cap1 set to PrimaAntiguedad. Example: 200 × 12 × 16 =
        ' 38400. Below 15, Total keeps its prior value.
        If mTRABAJADOR.Antiguedad >= 15 Then
          If mTRABAJADOR.SueldoDiario > (FONU_MUERTE * 2) Then
            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
            mCONCEPTOS("33").Total = (FONU_MUERTE * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
          Else
            mCONCEPTOS("33").Cap1 = mFINIQUITO.PrimaAntiguedad
            mCONCEPTOS("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
          End If
        End If

      End If

    Catch ex As Exception
      MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Punctuality bonus (40). Captured takes the first nonzero of Cap1 to Cap3. Uncaptured, the
  ''' amount is daily wage × counted days × a rate from gPARAMS02. The whole amount is taxable and
  ''' is not added to PGR1 here.
  ''' </summary>
  Public Function _
    p_40_PremioPuntualidad_fin(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
    )
    Dim HORAS_DOBLES, HORAS_TRIPLES, HORAS_DOBLES_CALCULO As Double
    Dim CONCEPTO As CLS_CONCEPTO

    Try

      Dim MINIMO As Double
      MINIMO = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

      Dim ACUM_MAX, ACUM, PP_SEMANAL, PP_POR_DIA As Double
      CONCEPTO = mCONCEPTOS("40")
      ' Counted days are DVIG + 20.Cap1 + DPEND + DIASC + DIASZ + SEPD. They are capped at 15 for
      ' period categories starting with Q and at 6 otherwise. The cap applies before DINCAP,
      ' DIASJ, DIASR, DIASS and DIASX are subtracted. Example: 16 days in a Q period become 15,
      ' and 2 DINCAP days then leave 13.
      ACUM_MAX = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
      ' CategoriaFactor "C" selects PremioPuntualidadCp; anything else selects
      ' PremioPuntualidadSp.
      If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
        PP_POR_DIA = gPARAMS02.PremioPuntualidadCp
      Else
        PP_POR_DIA = gPARAMS02.PremioPuntualidadSp
      End If


      If CONCEPTO.Capturado Then
        If CONCEPTO.Cap1 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap1
        ElseIf CONCEPTO.Cap2 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap2
        ElseIf CONCEPTO.Cap3 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap3
        Else
          CONCEPTO.Total = 0
        End If
      Else

        ACUM = mCONCEPTOS("DVIG").Total + mCONCEPTOS("20").Cap1 +
               mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total +
               mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total
        ACUM = IIf(ACUM > ACUM_MAX, ACUM_MAX, ACUM)
        ACUM -= mCONCEPTOS("DINCAP").Total
        ACUM -= mCONCEPTOS("DIASJ").Total

        ACUM -= mCONCEPTOS("DIASR").Total
        ACUM -= mCONCEPTOS("DIASS").Total
        ACUM -= mCONCEPTOS("DIASX").Total

        ' Subtractions can go below zero, so the result is floored. Example: 13 days × 300 × a
        ' rate of 0.1 = 390.
        ACUM = IIf(ACUM < 0, 0, ACUM)
        PP_SEMANAL = mTRABAJADOR.SueldoDiario * ACUM
        CONCEPTO.Total = PP_SEMANAL * PP_POR_DIA


        ' Any DIASF or DIASS day cancels the bonus entirely, after the formula has run.
        If mCONCEPTOS("DIASF").Total + mCONCEPTOS("DIASS").Total > 0 Then
          CONCEPTO.Total = 0
        End If

      End If

      CONCEPTO.Exento = 0
      CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

    Catch ex As Exception
      MessageBox.Show("p_40_PremioPuntualidad_fin : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Attendance bonus (41). It uses the same capture rules and day count as
  ''' p_40_PremioPuntualidad_fin, with two differences. The day value is the daily UMA or minimum
  ''' wage chosen by AplicaUma, not the worker's wage. DIASF days do not cancel it. Example: 13 days
  ''' × 100 × a rate of 0.1 = 130. The bonus is wholly taxable and is not added to PGR1 here.
  ''' </summary>
  Public Function _
    p_41_PremioAsistencia_Fin(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
    )
    Dim CONCEPTO As CLS_CONCEPTO

    Try

      Dim MINIMO, SUELDO_DIA, PRESTAMO_ASIS_ACUM_MENSUAL, PAGO_ASISTENCIA As Double
      MINIMO = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

      CONCEPTO = mCONCEPTOS("41")
      Dim ACUM_MAX, ACUM, PP_SEMANAL As Double
      ACUM_MAX = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)

      If CONCEPTO.Capturado Then
        If CONCEPTO.Cap1 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap1
        ElseIf CONCEPTO.Cap2 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap2
        ElseIf CONCEPTO.Cap3 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap3
        Else
          CONCEPTO.Total = 0
        End If
      Else

        ACUM = mCONCEPTOS("DVIG").Total + mCONCEPTOS("20").Cap1 +
               mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASC").Total +
               mCONCEPTOS("DIASZ").Total + mCONCEPTOS("SEPD").Total

        ACUM = IIf(ACUM > ACUM_MAX, ACUM_MAX, ACUM)
        ACUM -= mCONCEPTOS("DINCAP").Total
        ACUM -= mCONCEPTOS("DIASJ").Total

        ACUM -= mCONCEPTOS("DIASR").Total
        ACUM -= mCONCEPTOS("DIASS").Total
        ACUM -= mCONCEPTOS("DIASX").Total

        ACUM = IIf(ACUM < 0, 0, ACUM)
        PP_SEMANAL = MINIMO * ACUM

        ' CategoriaFactor "C" selects PremioAsistenciaCp; anything else selects
        ' PremioAsistenciaSp.
        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
          CONCEPTO.Total = PP_SEMANAL * gPARAMS02.PremioAsistenciaCp
        Else
          CONCEPTO.Total = PP_SEMANAL * gPARAMS02.PremioAsistenciaSp
        End If

      End If

      CONCEPTO.Exento = 0
      CONCEPTO.Gravado = CONCEPTO.Total - CONCEPTO.Exento

    Catch ex As Exception
      MessageBox.Show("p_41_PremioAsistencia_Fin : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Worker savings-fund payout (44), fully exempt. EX44 is assigned here and then added to by
  ''' p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first within a run.
  ''' </summary>
  Public Function _
    p_44_LiquidacionFondoAhorroTrabajador(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION
    )
    Dim CONCEPTO As CLS_CONCEPTO

    Try

      CONCEPTO = mCONCEPTOS("44")
      ' Captured: the first nonzero of Cap1 to Cap3 becomes the amount, and all of it is exempt.
      If CONCEPTO.Capturado Then
        If CONCEPTO.Cap1 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap1
        ElseIf CONCEPTO.Cap2 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap2
        ElseIf CONCEPTO.Cap3 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap3
        Else
          CONCEPTO.Total = 0
        End If

        CONCEPTO.Exento = CONCEPTO.Total
        mCONCEPTOS("EX44").Total = CONCEPTO.Exento
      Else
        ' Uncaptured: the 54 balance plus this run's 42 total. Example: balance 5000 and a 42
        ' total of 200 give 5200, all exempt. With no 54 balance, the 42 total is added to
        ' whatever Total and Exento already held.
        If mSALDOS("54") IsNot Nothing Then
          CONCEPTO.Total = mSALDOS("54").Saldo
          CONCEPTO.Exento = mSALDOS("54").Saldo
        End If
        CONCEPTO.Total += mCONCEPTOS("42").Total
        CONCEPTO.Exento += mCONCEPTOS("42").Total
        mCONCEPTOS("EX44").Total = CONCEPTO.Exento
      End If

    Catch ex As Exception
      MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Employer savings-fund payout (44A). It follows the same rules as p_44 but uses balance 54A,
  ''' again adding the 42 total. Its exempt part is added to EX44, so EX44 ends as the sum of both
  ''' payouts: 5200 + 5200 = 10400 for two equal balances.
  ''' </summary>
  Public Function _
    p_44A_LiquidacionFondoAhorroEmpresa(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION
    )
    Dim CONCEPTO As CLS_CONCEPTO

    Try

      CONCEPTO = mCONCEPTOS("44A")

      If CONCEPTO.Capturado Then
        If CONCEPTO.Cap1 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap1
        ElseIf CONCEPTO.Cap2 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap2
        ElseIf CONCEPTO.Cap3 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap3
        Else
          CONCEPTO.Total = 0
        End If

        CONCEPTO.Exento = CONCEPTO.Total
        mCONCEPTOS("EX44").Total += CONCEPTO.Exento
      Else
        If mSALDOS("54A") IsNot Nothing Then
          CONCEPTO.Total = mSALDOS("54A").Saldo
          CONCEPTO.Exento = mSALDOS("54A").Saldo
        End If
        CONCEPTO.Total += mCONCEPTOS("42").Total
        CONCEPTO.Exento += mCONCEPTOS("42").Total

        mCONCEPTOS("EX44").Total += CONCEPTO.Exento
      End If

    Catch ex As Exception
      MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Food vouchers (45) and their exempt part, mirrored into 49 and EX49. The exempt ceiling is a
  ''' month of daily UMA or daily minimum wage, taken as 30.4 days. It is prorated by counted days
  ''' over the calendar days of the period's start month. If counted days come to zero or fewer, the
  ''' method returns without touching 45, 49 or EX49.
  ''' </summary>
  Public Function _
    p_45_ValesDespensa_FIN(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
    )
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim PERIODO As CLS_PERIODO
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim DIAS_TRABAJADOS As Integer
    Dim PAGO_DESPENSA, DESPENSA_MENSUAL, ASIS, AREDO As Double
    Dim DIAS_DESPENSA As Integer
    Dim PRIMA_DESPENSA_CP, PRIMA_DESPENSA_SP As Double

    Try

      PERIODO = mPERIODO
      TRABAJADOR = mTRABAJADOR
      CONCEPTOS = mCONCEPTOS
      Dim dblTOTALDIAS As Double = (CONCEPTOS("DVIG").Total + CONCEPTOS("DFXV").Total + CONCEPTOS("DPEND").Total +
                                    CONCEPTOS("DIASC").Total)
      dblTOTALDIAS -= CONCEPTOS("DINCAP").Total
      dblTOTALDIAS -= CONCEPTOS("DIASF").Total
      dblTOTALDIAS -= CONCEPTOS("DIASJ").Total

      dblTOTALDIAS -= CONCEPTOS("DIASM").Total
      dblTOTALDIAS -= CONCEPTOS("DIAST").Total
      dblTOTALDIAS -= CONCEPTOS("DIASP").Total

      dblTOTALDIAS -= CONCEPTOS("DIASR").Total
      dblTOTALDIAS -= CONCEPTOS("DIASS").Total
      dblTOTALDIAS -= CONCEPTOS("DIASX").Total
      If dblTOTALDIAS <= 0 Then Exit Function
      Dim DIAS, DESPENSA_PAGO_MES, EXE45, UMAS As Double
      Dim D As Integer

      'Un mes = 30.4
      D = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
      ' The same rounding rule is used throughout: a fraction above 0.5 rounds up, and 0.5 or less
      ' is dropped, so 1470.5 becomes 1470. Example: a daily UMA of 100 gives 3040 for the month.
      UMAS = IIf(CONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.4
      If UMAS - Decimal.Truncate(UMAS) > 0.5 Then
        UMAS = Decimal.Truncate(UMAS) + 1
      Else
        UMAS = Decimal.Truncate(UMAS)
      End If

      ' Proration example: 3040 / 31 days × 15 counted days = 1470.97, which rounds to 1471.
      UMAS = UMAS / D * dblTOTALDIAS
      If UMAS - Decimal.Truncate(UMAS) > 0.5 Then
        UMAS = Decimal.Truncate(UMAS) + 1
      Else
        UMAS = Decimal.Truncate(UMAS)
      End If


      ' Because of the Or, a nonzero Cap1 counts as captured even when the Capturado flag is off.
      ' A captured amount above the ceiling is split: 2000 against 1471 gives 1471 exempt and 529
      ' taxable.
      If CONCEPTOS("45").Capturado Or
         CONCEPTOS("45").Cap1 <> 0 Then

        CONCEPTOS("45").Total = CONCEPTOS("45").Cap1
        EXE45 = IIf(CONCEPTOS("45").Total <= UMAS, CONCEPTOS("45").Total, UMAS)
        CONCEPTOS("45").Exento = EXE45
        CONCEPTOS("45").Gravado = CONCEPTOS("45").Total - EXE45
        CONCEPTOS("EX49").Total = EXE45
        CONCEPTOS("49").Exento = EXE45
        ' 49 takes the same exempt amount as 45. Its taxable part is its own Total minus that
        ' amount.
        CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
      Else
        Dim VALOR_DESPENSA As Double = 0
        Dim DespensaFactor As Double = 0
        CONCEPTOS("45").Total = 0

        Dim PRIMA_DESPENSA_DIA As Double = 0

        ' A TipoTrabajador starting with S selects ValesDespensaSp; anything else selects
        ' ValesDespensaCp.
        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
          PRIMA_DESPENSA_DIA = gPARAMS02.ValesDespensaSp
        Else
          PRIMA_DESPENSA_DIA = gPARAMS02.ValesDespensaCp
        End If

        ' Wage × days × rate is rounded and then capped at the ceiling, so the computed voucher is
        ' always fully exempt. Example: 300 × 15 × 0.4 = 1800 is cut to 1471, with nothing
        ' taxable.
        VALOR_DESPENSA = (TRABAJADOR.SueldoDiario * dblTOTALDIAS * PRIMA_DESPENSA_DIA)
        If VALOR_DESPENSA - Decimal.Truncate(VALOR_DESPENSA) > 0.5 Then
          VALOR_DESPENSA = Decimal.Truncate(VALOR_DESPENSA) + 1
        Else
          VALOR_DESPENSA = Decimal.Truncate(VALOR_DESPENSA)
        End If

        If VALOR_DESPENSA > UMAS Then VALOR_DESPENSA = UMAS

        CONCEPTOS("45").Total = VALOR_DESPENSA

        EXE45 = IIf(CONCEPTOS("45").Total <= UMAS, CONCEPTOS("45").Total, UMAS)
        CONCEPTOS("45").Exento = EXE45
        CONCEPTOS("45").Gravado = CONCEPTOS("45").Total - EXE45

        CONCEPTOS("EX49").Total = EXE45
        CONCEPTOS("49").Exento = EXE45
        CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
      End If

    Catch ex As Exception
      MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Savings-box payout (49Y). Captured Cap1, Cap2 or Cap3 come first. Otherwise, when a "64"
  ''' balance exists, Total takes its saldo. With no such balance, Total is left as it was.
  ''' </summary>
  Public Function _
    p_49Y_LiquidacionCajaAhorro(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION
    )
    Dim CONCEPTO As CLS_CONCEPTO

    Try

      CONCEPTO = mCONCEPTOS("49Y")
      If CONCEPTO.Capturado Then
        If CONCEPTO.Cap1 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap1
        ElseIf CONCEPTO.Cap2 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap2
        ElseIf CONCEPTO.Cap3 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap3
        Else
          CONCEPTO.Total = 0
        End If
      ElseIf mSALDOS("64") IsNot Nothing Then
        CONCEPTO.Total = mSALDOS("64").Saldo
      End If

    Catch ex As Exception
      MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Savings-box interest (49Z). Only a captured entry changes Total, which takes the first nonzero
  ''' of Cap1 to Cap3, or zero. Otherwise Total stays as earlier steps left it.
  ''' </summary>
  Public Function _
    p_49Z_LiquidacionInteresesCaja(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION
    )
    Dim CONCEPTO As CLS_CONCEPTO

    Try

      CONCEPTO = mCONCEPTOS("49Z")
      If CONCEPTO.Capturado Then
        If CONCEPTO.Cap1 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap1
        ElseIf CONCEPTO.Cap2 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap2
        ElseIf CONCEPTO.Cap3 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap3
        Else
          CONCEPTO.Total = 0
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Uniform (818). Captured uses Cap1. Otherwise, when the yearly accumulation of 60 is nonzero,
  ''' the amount is three days of wage capped at 350: 100 a day gives 300, and 150 a day gives 350.
  ''' With no such accumulation, Total is untouched.
  ''' </summary>
  Public Function _
    p_818_UNIFORME_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
    )
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

    Try

      TRABAJADOR = mTRABAJADOR
      CONCEPTOS = mCONCEPTOS


      If CONCEPTOS("818").Capturado Then
        CONCEPTOS("818").Total = CONCEPTOS("818").Cap1
      ElseIf mANUALES("60").AcumuladoAnual <> 0 Then
        CONCEPTOS("818").Total = IIf((TRABAJADOR.SueldoDiario * 3) < 350, TRABAJADOR.SueldoDiario * 3, 350)
      End If

    Catch ex As Exception
      MessageBox.Show("p_818_UNIFORME_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Period income tax (51) and its negative counterpart (51A), computed from PGR1. The period's
  ''' taxable income is projected to a month and taxed with the 113 table. The 115 table supplies a
  ''' subsidy that offsets it. Both figures are scaled back to the period's days. The method is
  ''' Overridable, so a derived class may replace it.
  ''' </summary>
  Public Overridable Function _
    d_51_ISPT_FIN_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
    )
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim PERIODO As CLS_PERIODO
    Dim ANUALES As CLS_COLLECTION_CONCEPTOS
    Dim CONCEPTO As CLS_CONCEPTO
    Dim REDONDEOS As CLS_CONCEPTO
    Dim BASE, TASA, CUOTA, TOTAL_IMPUESTO, MONTO_SUBSIDIO As Double
    Dim TABLA As CLS_TABLAS_IMPUESTOS
    Dim SUBSIDIO, DIAS_PERIODO As Integer
    Dim SUBSIDIO_V95 As CLS_TABLAS_IMPUESTOS
    Dim PERCEPCIONES_GRAVADAS, MONTO_X_DIA, TOTAL_X_MES As Double
    Dim PERCEPCIONES_GRAVADAS_PROYECTADA As Double

    Try

      Dim DIAS_X_MES As Double = gPARAMS02.DiasProyecta

      TRABAJADOR = mTRABAJADOR
      CONCEPTOS = mCONCEPTOS
      PERIODO = mPERIODO
      ANUALES = mANUALES

      ' The period's days are DVIG + DVAC + DPEND. They drive both the projection and the scaling
      ' back.
      Dim TOTAL_DIAS As Double = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total
      Dim TOTAL_DIAS_ANUAL As Double = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual

      ' At month end, the month's actual taxable income is used: PGR1 accumulated this month plus
      ' this run. Otherwise PGR1 is scaled from the period's days to DiasProyecta days: 6000 over
      ' 15 days with DiasProyecta 30.4 projects to 12160. Zero days gives a zero projection.
      If PERIODO.IsMesFin Then
        TOTAL_X_MES = (ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total)
      Else
        If TOTAL_DIAS > 0 Then
          TOTAL_X_MES = (CONCEPTOS("PGR1").Total / TOTAL_DIAS) * DIAS_X_MES
        Else
          TOTAL_X_MES = 0
        End If
      End If

      ' A nonzero Cap1, Cap2 or Cap3 on PGR1 replaces the taxable base, checked in that order, and
      ' the projection is redone from it.
      If CONCEPTOS("PGR1").Cap1 <> 0 Then
        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
        TOTAL_X_MES = (CONCEPTOS("PGR1").Total / TOTAL_DIAS) * DIAS_X_MES
      ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
        TOTAL_X_MES = (CONCEPTOS("PGR1").Total / TOTAL_DIAS) * DIAS_X_MES
      ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
        TOTAL_X_MES = (CONCEPTOS("PGR1").Total / TOTAL_DIAS) * DIAS_X_MES
      End If


      ' Each table row is selected by the projected monthly amount.
      TABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TOTAL_X_MES)
      Dim TUISR As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TOTAL_X_MES)
      SUBSIDIO_V95 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TOTAL_X_MES)


      ' TASA holds the row's fixed fee, and CUOTA holds its marginal rate as a fraction. Example
      ' row: lower limit 8000, fee 500, rate 20%. On 12160 the monthly tax is (12160 − 8000) × 0.2
      ' + 500 = 1332.
      BASE = TABLA.LimiteInferior
      TASA = TABLA.CuotaFija
      CUOTA = TABLA.Excedente / 100

      TOTAL_IMPUESTO = (TOTAL_X_MES - BASE) * CUOTA + TASA


      ' Scaling back to the period: 1332 / 30.4 × 15 = 657.24. A captured IMP1 replaces this with
      ' Cap1.
      CONCEPTOS("IMP1").Total = TOTAL_IMPUESTO / DIAS_X_MES * TOTAL_DIAS
      If CONCEPTOS("IMP1").Capturado Then
        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
      End If

      ' SUBS is zeroed; the subsidy is carried by CRED instead.
      CONCEPTOS("SUBS").Total = 0


      ' The subsidy row's CuotaFija is scaled the same way into CRED, and a captured CRED replaces
      ' it with Cap1.
      Dim SUBSIDIO_AL_EMPLEO As Double = SUBSIDIO_V95.CuotaFija
      CONCEPTOS("CRED").Total = SUBSIDIO_AL_EMPLEO / DIAS_X_MES * TOTAL_DIAS
      If CONCEPTOS("CRED").Capturado Then
        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
      End If

      ' A positive tax minus subsidy goes to 51. A zero or negative difference goes to 51A as a
      ' negative number: 300 − 450 gives 51A = −150.
      Dim AJUSTE As Double = (CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total)
      If AJUSTE > 0 Then
        CONCEPTOS("51").Total = AJUSTE
        CONCEPTOS("51A").Total = 0
      Else
        CONCEPTOS("51").Total = 0
        CONCEPTOS("51A").Total = AJUSTE
      End If


      ' Captured 51 and 51A override the split last, so their Cap1 values win even if both end
      ' nonzero.
      If CONCEPTOS("51").Capturado Then CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
      If CONCEPTOS("51A").Capturado Then CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1

    Catch ex As Exception
      MessageBox.Show("d_51_ISR_FIN_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' The tax step that ProcesarCalculoFiniquito actually calls. It forwards to
  ''' CalculaISRFiniquitoIncisoC with the settlement's AplicaPagoSubs flag and turns any exception
  ''' into a message box.
  ''' </summary>
  Public Overridable Function _
    d_51_ISPT_ProyectaSUBSMen_FIN(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal AplicaPagoSubs As Boolean
    )

    Try

      CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Withholding 52. A captured 52 takes Cap1. Otherwise five parts are summed, each a rate times a
  ''' daily base times days.
  ''' </summary>
  Public Function _
    d_52_Imss_fin(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
    )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim CONCEPTO As CLS_CONCEPTO
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim ANUALES As CLS_COLLECTION_CONCEPTOS
    Dim SMG As Double
    Dim dr() As DataRow
    Dim dr1 As DataRow
    Dim CUOTAPATRONAL, EXCEDENTEPATRONAL, PRESTACIONESPATRONAL, GMAP, GMAS, RTP, IVTC As Double
    Dim CVTT, IVTT As Integer
    Dim DESIV, DESENF, DESMAT, DESINV, DESRT, DESNOM As Integer
    Dim DIAS_INCAP_ECG_C, DIAS_INCAP_ECG_S, DIAS_INCAP_MAT_S, DIAS_INCAP_RT_S, DIAS_MENOS_FALTAS, DIAS_NOMINA As Double
    Dim DIAS_MES As Integer
    Dim MEH As Double
    Dim VACACIONESDISFRUTADAS As Double

    Try

      CONCEPTOS = mCONCEPTOS
      TRABAJADOR = mTRABAJADOR
      ANUALES = mANUALES
      ' SMG is the daily UMA or the daily minimum wage, according to 52.AplicaUma. It sets the
      ' wage thresholds used below.
      SMG = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

      Dim DESMIN As Double = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
      MEH = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
      VACACIONESDISFRUTADAS = ANUALES("DAUS").AcumuladoMensual - ANUALES("DIASP").AcumuladoMensual
      VACACIONESDISFRUTADAS -= ANUALES("DIASM").AcumuladoMensual + ANUALES("DIAST").AcumuladoMensual
      If DIAS_NOMINA >= 7 Then
        VACACIONESDISFRUTADAS = VACACIONESDISFRUTADAS - 7
      Else
        VACACIONESDISFRUTADAS = 0
      End If

      Dim DAUS_VACACIONESDISFRUTADAS As Double = CONCEPTOS("DAUS").Total
      Dim DIAS_VACACIONESCP As Double = VACACIONESDISFRUTADAS + DAUS_VACACIONESDISFRUTADAS
      DIAS_VACACIONESCP = IIf(DIAS_VACACIONESCP < 0, 0, DIAS_VACACIONESCP)
      DIAS_VACACIONESCP = 0
      ' The period's paid days are DNOM + DPEND + DIASC + SEPD + DFXV + DPXP + DIASZ.
      Dim DIAS_NOMINA_PERIODO As Double = (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DIASC").Total +
                                           CONCEPTOS("SEPD").Total + CONCEPTOS("DFXV").Total + CONCEPTOS("DPXP").Total +
                                           CONCEPTOS("DIASZ").Total)

      Dim DiasCorrectos As Boolean = MEH = 31 And
                                     Mid(mPERIODO.Categoria, 1, 1) = "Q" And
                                     mPERIODO.IsMesFin = True And
                                     Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                                     gPARAMS02.PagoConfianza = True

      CONCEPTO = mCONCEPTOS("52")

      ' Every day base subtracts DINCAP, DIASM and DIAST. The two _DVAC bases also subtract this
      ' period's DAUS. Example: 15 paid days, 1 DINCAP day and 2 DAUS days give 14 and 12.
      Dim DIAS_DE_INCAPACIDAD_CP As Double = DIAS_NOMINA_PERIODO - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

      Dim DIAS_DE_INCAPACIDAD_SP As Double = DIAS_NOMINA_PERIODO - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
      Dim DIAS_DE_INCAPACIDAD_SP_CEYVAC As Double = DIAS_NOMINA_PERIODO - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
      Dim DIAS_DE_INCAPACIDAD_SP_DVAC As Double = DIAS_NOMINA_PERIODO - DAUS_VACACIONESDISFRUTADAS - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
      Dim DIAS_DE_INCAPACIDAD_CP_DVAC As Double = DIAS_NOMINA_PERIODO - DAUS_VACACIONESDISFRUTADAS - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
      Dim DESCUENTOCP As Double
      Dim DESCUENTOSP As Double
      Dim DESCUENTOVACCP As Double
      Dim DESCUENTOVACSP As Double
      Dim DESCUENTOVACSPDIAS As Double
      Dim DESINVPATRON As Boolean = False

      If CONCEPTO.Capturado Then
        CONCEPTO.Total = CONCEPTO.Cap1
      Else

        Dim SUELDOINTEGRADO As Double = TRABAJADOR.SueldoIntegrado

        ' The rates are percents. Sorting FECHA in descending order and taking the first row
        ' selects the newest rate set dated on or before the period end. With no row, every rate
        ' stays zero and the withholding is zero.
        dr = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
        If dr.Length > 0 Then
          dr1 = dr(0)
          CUOTAPATRONAL = IIf(Not IsDBNull(dr1("cpt")), dr1("cpt"), 0)
          EXCEDENTEPATRONAL = IIf(Not IsDBNull(dr1("pdt")), dr1("pdt"), 0)
          PRESTACIONESPATRONAL = IIf(Not IsDBNull(dr1("crpt")), dr1("crpt"), 0)
          GMAP = IIf(Not IsDBNull(dr1("ivt")), dr1("ivt"), 0)
          IVTC = IIf(Not IsDBNull(dr1("cvt")), dr1("cvt"), 0)
          CVTT = IIf(Not IsDBNull(dr1("cvst")), dr1("cvst"), 0)
          IVTT = IIf(Not IsDBNull(dr1("ivst")), dr1("ivst"), 0)
        End If

        ' This part is charged only on integrated wage above three SMG and is floored at zero.
        ' Example: integrated 500, SMG 100, rate 1.1% and 14 days give (500 − 300) × 0.011 × 14 =
        ' 30.8.
        DESCUENTOCP = (SUELDOINTEGRADO - (SMG * 3)) * (CUOTAPATRONAL / 100) * DIAS_DE_INCAPACIDAD_CP
        If DESCUENTOCP < 0 Then DESCUENTOCP = 0
        DESCUENTOSP = SUELDOINTEGRADO * (EXCEDENTEPATRONAL / 100) * DIAS_DE_INCAPACIDAD_SP

        DESCUENTOVACCP = SUELDOINTEGRADO * (PRESTACIONESPATRONAL / 100) * DIAS_DE_INCAPACIDAD_SP_CEYVAC

        ' These two parts cap the integrated wage at IVTT × SMG and at CVTT × SMG respectively
        ' before applying their rates.
        If TRABAJADOR.SueldoIntegrado >= (IVTT * SMG) Then
          DESCUENTOVACSP = SMG * IVTT * (GMAP / 100) * DIAS_DE_INCAPACIDAD_SP_DVAC
        Else
          DESCUENTOVACSP = TRABAJADOR.SueldoIntegrado * (GMAP / 100) * DIAS_DE_INCAPACIDAD_SP_DVAC
        End If
        If TRABAJADOR.SueldoIntegrado >= (CVTT * SMG) Then
          DESCUENTOVACSPDIAS = SMG * CVTT * (IVTC / 100) * DIAS_DE_INCAPACIDAD_CP_DVAC
        Else
          DESCUENTOVACSPDIAS = TRABAJADOR.SueldoIntegrado * (IVTC / 100) * DIAS_DE_INCAPACIDAD_CP_DVAC
        End If

        If DESCUENTOCP < 0 Then DESCUENTOCP = 0
        ' Workers at or below the minimum wage are not charged. Their sum goes to PCOSM and 52 is
        ' zeroed. Others get the sum in 52, with 52A zeroed.
        If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
          CONCEPTOS("52").Total = 0

          CONCEPTOS("PCOSM").Total = DESCUENTOCP + DESCUENTOSP + DESCUENTOVACCP + DESCUENTOVACSP + DESCUENTOVACSPDIAS
        Else
          CONCEPTOS("52").Total = DESCUENTOCP + DESCUENTOSP + DESCUENTOVACCP + DESCUENTOVACSP + DESCUENTOVACSPDIAS
          CONCEPTOS("52A").Total = 0
        End If

      End If


    Catch ex As Exception
      MessageBox.Show("d_52_Imss_fin : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Voucher deduction (53). It takes Cap1 when captured; otherwise it equals the 45 Total, so it
  ''' reflects p_45_ValesDespensa_FIN only if that method ran first.
  ''' </summary>
  Public Function _
    d_53_VALES_DESPENSA_FIN(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim TRABAJADOR As CLS_TRABAJADOR

    Try

      CONCEPTOS = mCONCEPTOS
      TRABAJADOR = mTRABAJADOR

      If CONCEPTOS("53").Capturado Then
        CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
      Else
        CONCEPTOS("53").Total = CONCEPTOS("45").Total
      End If

    Catch ex As Exception
      MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Savings-fund refund deduction (54B). Captured takes the first nonzero of Cap1 to Cap3.
  ''' </summary>
  Public Function _
    d_54B_DevFondoAhorroTrabajador(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION
    )
    Dim CONCEPTO As CLS_CONCEPTO
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim FALTA_JUSTIFICADA As Double

    Try

      FALTA_JUSTIFICADA = mANUALES("54B").AcumuladoAnual
      CONCEPTO = mCONCEPTOS("54B")
      CONCEPTOS = mCONCEPTOS
      If CONCEPTO.Capturado Then
        If CONCEPTO.Cap1 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap1
        ElseIf CONCEPTO.Cap2 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap2
        ElseIf CONCEPTO.Cap3 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap3
        Else
          CONCEPTO.Total = 0
        End If
      ElseIf mSALDOS("54") IsNot Nothing Then
        ' Uncaptured, with a 54 balance: 54 balance + 54A balance + twice this run's 42 total −
        ' what 54B already accumulated this year. Example: 5000 + 5000 + 2 × 200 − 1000 = 9400.
        ' Without a 54 balance, Total is left as it was.
        CONCEPTO.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (CONCEPTOS("42").Total * 2) - FALTA_JUSTIFICADA
      End If

    Catch ex As Exception
      MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' INFONAVIT credit withholding (56). Captured takes the first nonzero of Cap1 to Cap3.
  ''' Uncaptured, Tipo_mov_infonavit = 1 zeroes it. Credit types 1 to 4 compute it from credit days,
  ''' and any other type leaves Total untouched.
  ''' </summary>
  Public Function _
    d_56_CreditoInfonavit_fin(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
    )
    Dim CONCEPTO As CLS_CONCEPTO
    Dim PERIODO As CLS_PERIODO
    Dim DIAS_X_MES, DIAS_X_BIMESTRE As Double
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim PROCENTAJE_SALARIO As Double
    Dim UMA As Double
    Dim COMPLEMENTO_INFO As Double = 0

    Try

      PERIODO = mPERIODO
      TRABAJADOR = mTRABAJADOR

      DIAS_X_MES = DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
      CONCEPTO = mCONCEPTOS("56")

      If CONCEPTO.Capturado Then
        If CONCEPTO.Cap1 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap1
        ElseIf CONCEPTO.Cap2 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap2
        ElseIf CONCEPTO.Cap3 <> 0 Then
          CONCEPTO.Total = CONCEPTO.Cap3
        Else
          CONCEPTO.Total = 0
        End If
      Else
        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

          If (mTRABAJADOR.TipoCredito = 1 Or
              mTRABAJADOR.TipoCredito = 2 Or
              mTRABAJADOR.TipoCredito = 3 Or
              mTRABAJADOR.TipoCredito = 4) Then

            Dim DIAS_CREDITO As Double

            Dim DiasFaltasJust As Integer = 0
            Dim CRITERIO As String
            ' Proportional credits start from DiasCalculoInfonavit plus DFXV. They lose one day
            ' per gdtFALTAS row of type F, O, P, R or S and per gdtINCAPACIDADES row of type I, M
            ' or T, from FechaIniciaCredito to the period end. The result is floored at zero.
            If mTRABAJADOR.InfonavitProporcional Then
              DIAS_CREDITO = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total

              ' Si es proporcional quiere decir que sus descuentos deben ser desde
              '  la fecha de su ultimo movimiento. Sin embargo hay que restar las
              ' faltas injustificadas

              CRITERIO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
              Dim dr() = gdtFALTAS.Select(CRITERIO)
              DiasFaltasJust = dr.Length

              CRITERIO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " &
                         "(FECHA>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
              dr = gdtINCAPACIDADES.Select(CRITERIO)
              DiasFaltasJust += dr.Length

              DIAS_CREDITO -= DiasFaltasJust
              If DIAS_CREDITO <= 0 Then DIAS_CREDITO = 0

            Else
              ' Non-proportional credits use this period's day concepts plus 20.Cap1, less DAUS
              ' and DINCAP. This result is not floored.
              DIAS_CREDITO = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total +
                             mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("20").Cap1
              DIAS_CREDITO -= (mCONCEPTOS("DAUS").Total + mCONCEPTOS("DINCAP").Total)
            End If


            ' Types 1 and 4 are a percent of the integrated wage per credit day. For credits
            ' granted on or before the cutoff in the code, the percent comes from the
            ' gdtDESCUENTOsINFONAVIT row whose range contains integrated wage / UMA. The column is
            ' the one matching a ValorCredito of 20, 25 or 30. Other ValorCredito values, and
            ' later credits, use ValorCredito itself. With no matching row, the percent stays
            ' zero.
            If mTRABAJADOR.TipoCredito = 1 Or
               mTRABAJADOR.TipoCredito = 4 Then
              If TRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim FACTOR_INFONAVIT As Double = (TRABAJADOR.SueldoIntegrado / UMA)
                Dim dr() As System.Data.DataRow = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & FACTOR_INFONAVIT & " AND Rango_superior >= " & FACTOR_INFONAVIT)
                If dr.Length > 0 Then
                  If TRABAJADOR.ValorCredito = 20 Then
                    COMPLEMENTO_INFO = dr(0)("20%")
                  ElseIf TRABAJADOR.ValorCredito = 25 Then
                    COMPLEMENTO_INFO = dr(0)("25%")
                  ElseIf TRABAJADOR.ValorCredito = 30 Then
                    COMPLEMENTO_INFO = dr(0)("30%")
                  Else
                    COMPLEMENTO_INFO = mTRABAJADOR.ValorCredito
                  End If
                End If
              Else
                COMPLEMENTO_INFO = mTRABAJADOR.ValorCredito
              End If

              ' Example: 20% × 500 integrated × 15 days / 100 = 1500.
              CONCEPTO.Total = ((COMPLEMENTO_INFO * (mTRABAJADOR.SueldoIntegrado * DIAS_CREDITO)) / 100)
              Dim SUELDOSM = mTRABAJADOR.SueldoIntegrado
              Dim PORCENTAJEM = COMPLEMENTO_INFO / 100
            ElseIf mTRABAJADOR.TipoCredito = 2 Then
              If DIAS_X_MES > 0 Then
                CONCEPTO.Total = (mTRABAJADOR.ValorCredito / DIAS_X_MES) * DIAS_CREDITO
                Dim PORCENTAJE = mTRABAJADOR.ValorCredito / 30
              Else
                CONCEPTO.Total = 0
              End If
            ElseIf mTRABAJADOR.TipoCredito = 3 Then
              ' Type 3 is UMA × ValorCredito × 2, divided by PERIODO.Dias_Bim and multiplied by
              ' credit days: 100 × 10 × 2 / 61 × 15 ≈ 491.80.
              UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
              CONCEPTO.Total = ((UMA * mTRABAJADOR.ValorCredito * 2) / PERIODO.Dias_Bim) * DIAS_CREDITO
              Dim PORCENTAJECDIAS As Double
              PORCENTAJECDIAS = (UMA * mTRABAJADOR.ValorCredito / 30)

            End If

          End If
        Else
          CONCEPTO.Total = 0
        End If
      End If


    Catch ex As Exception
      MessageBox.Show("d_56_CreditoInfonavit_fin : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Canteen deduction (59). Total is zeroed first, so any path that sets nothing ends at zero.
  ''' Captured uses Cap1.
  ''' </summary>
  Public Function _
    d_59_COMEDOREMPLEADOS_Fin(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim SMG As Double
    Dim BECAS_ALIMENTICIAS As Double
    Dim SUELDO_MINIMO, DESCUENTO_COMIDA As Double

    Try

      CONCEPTOS = mCONCEPTOS
      TRABAJADOR = mTRABAJADOR
      SMG = IIf(CONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
      Dim FACTOR As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 6)
      Dim DIAS, DIAS_INJU, DIAS_INJU2, DIAS_X_MES, DIAS_FALTOS, IMSS_POR_DIA, IMSS_A_PAGAR As Double
      Dim DIAS_INJUST As Integer
      Dim DESC_COMIDA, DESCUENTOCOMIDA As Double


      CONCEPTOS("59").Total = 0
      If CONCEPTOS("59").Capturado Then
        If CONCEPTOS("59").Cap1 <> 0 Then
          CONCEPTOS("59").Total = CONCEPTOS("59").Cap1
        Else
          CONCEPTOS("59").Total = 0
        End If
      Else
        ' Counted days are DVIG + 20.Cap1 + DPEND + DIASC + DIASZ, capped at 15 for Q categories
        ' and 6 otherwise, less DINCAP, DFXV, DIASM and DIAST, floored at zero. DIAS_INJUST is an
        ' Integer, so the sum and the subtraction are rounded on assignment. Cap2 keeps the day
        ' count.
        DIAS_INJUST = CInt(CONCEPTOS("DVIG").Total + CONCEPTOS("20").Cap1 +
                           CONCEPTOS("DPEND").Total + CONCEPTOS("DIASC").Total +
                           CONCEPTOS("DIASZ").Total)

        DIAS_INJUST = IIf(DIAS_INJUST > FACTOR, FACTOR, DIAS_INJUST)
        DIAS_INJUST -= (CONCEPTOS("DINCAP").Total + CONCEPTOS("DFXV").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
        If DIAS_INJUST < 0 Then DIAS_INJUST = 0
        CONCEPTOS("59").Cap2 = DIAS_INJUST


        Dim USO_COMEDOR As String = ""
        Dim dr As DataRow()

        ' uso_comedor comes from the worker's first gdtDATOsEXTRAS row. A missing row or a null
        ' value leaves it empty, and an empty value does not start with N, so the worker is
        ' charged.
        dr = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
        If dr.Length > 0 Then
          USO_COMEDOR = IIf(Not IsDBNull(dr(0)("uso_comedor")), dr(0)("uso_comedor"), "")
        End If
        ' The charge applies only when DescuentoComedor is on. Example: 13 days × Alimentos 20 =
        ' 260.
        If gPARAMS02.DescuentoComedor And (Mid(USO_COMEDOR.Trim.ToUpper, 1, 1) <> "N") Then
          CONCEPTOS("59").Total = (gPARAMS02.Alimentos * DIAS_INJUST)
        End If

      End If


    Catch ex As Exception
      MessageBox.Show("d_59_COMEDOREMPLEADOS_Fin : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Incapacity days (DINCAP). Captured uses Cap1. Uncaptured days are computed only when
  ''' PagoVigencia is "NO"; otherwise DINCAP is left as it was. The method is Overridable.
  ''' ProcesarCalculoFiniquito later also calls c_DINCAP_DiasIncapacidad on the same entry.
  ''' </summary>
  Public Overridable Function _
    c_DINCAP_DiasIncapacidadEGFIN(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    )
    Dim TRABAJADOR As CLS_TRABAJADORc
    Dim DIAS_INCAP As Integer
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim PERIODO As CLS_PERIODO
    Dim FALTAS As String
    Dim SEMANAS As Integer
    Dim FINI, FFIN As Date
    Dim DV As DataView
    Dim dtAusentismos As DataTable
    Dim DAUS As Double

    Try

      TRABAJADOR = mTRABAJADOR
      CONCEPTOS = mCONCEPTOS
      PERIODO = mPERIODO
      DIAS_INCAP = 0

      If CONCEPTOS("DINCAP").Capturado Then
        CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
      ElseIf gPARAMS02.PagoVigencia = "NO" Then

        ' TipoCorteIncapacidades "A" counts within the period's cut dates; otherwise the period's
        ' own dates are used. A last movement that falls inside the window moves the start to that
        ' date.
        If gPARAMS02.TipoCorteIncapacidades = "A" Then
          FINI = PERIODO.FechaCorteInicial
          FFIN = PERIODO.FechaCorteFinal
        Else
          FINI = PERIODO.FechaInicial
          FFIN = PERIODO.FechaFinal
        End If

        'Fecha Inicial es FechaUltimoMov
        'si esta en el mismo periodo y la ultima fecha es mayor
        If TRABAJADOR.FechaUltimoMov >= FINI And TRABAJADOR.FechaUltimoMov <= FFIN Then FINI = TRABAJADOR.FechaUltimoMov

        Dim dr() As DataRow
        FALTAS = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FINI, "dd/MM/yyyy") & "' and fha194<='" & Format(FFIN, "dd/MM/yyyy") & "') and (tipo ='I')"
        dr = gdtFALTAS.Select(FALTAS)

        DIAS_INCAP = dr.Length

        ' For categories starting with S, six or more days become 7.
        If Mid(PERIODO.Categoria.Trim, 1, 1) = "S" And (DIAS_INCAP >= 6) Then
          DIAS_INCAP = 7
        End If

        CONCEPTOS("DINCAP").Cap1 = DIAS_INCAP
        CONCEPTOS("DINCAP").Total = DIAS_INCAP

      End If

    Catch ex As Exception
      MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Worked days (DVIG) net of vacation days (DVAC). A captured entry or a nonzero Cap1 uses Cap1.
  ''' </summary>
  Public Function _
    c_DVIG_DiasTrabajados_FIN(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
    )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim PERIODO As CLS_PERIODO
    Dim TRABAJADOR As CLS_TRABAJADORc


    Try

      TRABAJADOR = mTRABAJADOR
      PERIODO = mPERIODO
      CONCEPTOS = mCONCEPTOS

      If CONCEPTOS("DVIG").Cap1 <> 0 Or
         CONCEPTOS("DVIG").Capturado Then

        CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1

      ElseIf gPARAMS02.PagoConfianza Then

        ' Not applies to the comparison alone, so the test is "TipoTrabajador is not SA, and the
        ' period is month end". Only with PagoConfianza on are worked days capped at 15 when the
        ' period has at least 15 days: 16 worked with 2 DVAC give 13.
        If Not TRABAJADOR.TipoTrabajador.Trim = "SA" And PERIODO.IsMesFin Then

          If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
            CONCEPTOS("DVIG").Total = 15 - CONCEPTOS("DVAC").Total
          Else
            CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
          End If

        Else

          CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total

        End If

      Else

        CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total

      End If

      ' Every other case uses DiasTrabajados − DVAC. A negative result, for example more vacation
      ' days than worked days, becomes zero.
      If CONCEPTOS("DVIG").Total < 0 Then
        CONCEPTOS("DVIG").Total = 0
      End If

    Catch ex As Exception
      MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Absence days (DAUS). These are absence-table rows of types F, I, O, P, R, S and PE within the
  ''' period's cut dates, subtracted from DVIG and floored at zero. DVIG is reduced rather than
  ''' recomputed, so this must run after DVIG is set and only once per run.
  ''' </summary>
  Public Function _
    c_DAUS_DiasAusentismos_FIN(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
    )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
    Dim TRABAJADOR2 As CLS_TRABAJADORc
    Dim PERIODO As CLS_PERIODO

    Dim MES As Integer
    Dim ANIO As Integer
    Dim FECHASEMANA As Date
    Dim MESANTERIOR As Integer
    Dim ANIOANTERIOR As Integer
    Dim FECHASEMANAANTERIOR As Date
    Dim HAYSEMANAANTERIOR As Boolean
    Dim HAYSEMANAACTUAL As Boolean


    Dim dtDES, dtRET, dtRP, dtSUSP, dtDESC, dtAusentismos As DataTable
    Dim dvDES, dvRET, dvPND, dvSUSP, dvDESC As DataView
    Dim strWhereDES, strWhereRET, strWhereRP, strWhereSUSP, strWhereDESC, drDVAC() As DataRow

    Dim EXTRAS, EXTRAS_ANTERIOR, EXTRAS_ACTUAL As Double
    Dim RETARDOS, RETARDOS_ANTERIOR, RETARDOS_ACTUAL As Double
    Dim DESCANSOS, DESCANSOS_ANTERIOR, DESCANSOS_ACTUAL As Double

    Try

      TRABAJADOR2 = mTRABAJADOR
      CONCEPTOS = mCONCEPTOS
      PERIODO = mPERIODO

      ' MES and ANIO step back one month from the cut end, wrapping January to December of the
      ' previous year.
      MES = CInt(PERIODO.FechaCorteFinal.Month.ToString) - 1
      ANIO = PERIODO.FechaCorteFinal.Year.ToString

      If MES <= 0 Then
        MES = 12
        ANIO -= 1
      End If

      FECHASEMANAANTERIOR = CDate("23/" & MES & "/" & ANIO)
      FECHASEMANA = CDate("22/" & PERIODO.FechaCorteFinal.Month.ToString & "/" & PERIODO.FechaCorteFinal.Year.ToString)


      dtAusentismos = TRABAJADOR2.GetAusentismos()
      Dim AUSENTISMOS As Integer = 0
      Dim CRITERIO As String
      If (Not dtAusentismos Is Nothing) Then
        ' Each matching row counts as one day. With no absence table, DAUS becomes zero and DVIG
        ' is unchanged.
        CRITERIO = "(fecha_ausentismo>=#" & Format(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) " &
                   "AND (fecha_ausentismo<=#" & Format(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) " &
                   "AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
        AUSENTISMOS = dtAusentismos.Select(CRITERIO).Length
      End If


      CONCEPTOS("DAUS").Total = 0
      CONCEPTOS("DAUS").Total = AUSENTISMOS

      CONCEPTOS("DVIG").Total -= CONCEPTOS("DAUS").Total

      If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0


    Catch ex As Exception
      MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Net pay (TOTA) rounded to whole units. Math.Round uses banker's rounding by default, so an
  ''' exact .5 goes to the even neighbor.
  ''' </summary>
  Public Function _
    c_TOTA_NOMINA_EN_EFECTIVO_FIN(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    )
    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

    Try

      CONCEPTOS = mCONCEPTOS

      CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total

      Dim totaEntero As Double = System.Math.Round(CONCEPTOS("TOTA").Total, 0)
      Dim RedondeoAgranel As Double = CONCEPTOS("TOTA").Total - totaEntero
      ' The leftover is rounded to cents, stored in REDO and added to DEDU, so PERC − DEDU still
      ' equals TOTA. Example: 1234.56 becomes 1235, REDO is −0.44 and DEDU drops by 0.44.
      RedondeoAgranel = System.Math.Round(RedondeoAgranel, 2)

      CONCEPTOS("REDO").Total = RedondeoAgranel
      CONCEPTOS("TOTA").Total = totaEntero

      CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total

    Catch ex As Exception
      MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Exempt split of the indemnity concepts, delegated to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_.
  ''' ProcesarCalculoFiniquito runs it after 32, 32A, 32B and 33 are set.
  ''' </summary>
  Public Function _
    c_EXENTOS_INDEMNIZACION_(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
    )

    Try

      MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    Catch ex As Exception
      MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Runs the whole settlement on one concept collection in a fixed order. Day counts come first,
  ''' then earnings, then the perception, exempt and taxable totals. Next come balances and
  ''' deductions, tax, other withholdings and provisions, and finally the final totals. Later steps
  ''' read what earlier ones wrote, so reordering changes the results. Each step shown in this class
  ''' traps its own errors, so one failure shows a message and the run continues.
  ''' </summary>
  Public Sub _
    ProcesarCalculoFiniquito(
      ByVal mTRABAJADOR As CLS_TRABAJADORc,
      ByVal mPERIODO As CLS_PERIODO,
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
      ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
      ByVal LiqPrestamos As Boolean
    )

    Try

      ' Day-count concepts come first because most amounts below are days × rate.
      c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DIASJ_DiasFaltaJustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      ' This runs after c_DINCAP_DiasIncapacidadEGFIN and works on the same DINCAP entry.
      c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)


      p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

      p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02J_DESCANSO_X_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      P_02K_PERMISOS_AL_50(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02L_FaltaJust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_02M_DiasPagadosMas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

      p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_04A_DESPENSA_CONTRATO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_05_DiasPendientesFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      P_05A_DESC_FESTIVO_VAC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      P_05B_DEVOLUCION_DIAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_06_IncentivoProductividad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_07_PremioEficiencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_09_HorasNoTrabajadas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

      ' Within this call, 10 is settled before 17 and 18 because they share its exempt ceiling.
      p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
      p_10A_HorasDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
      p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      P_12A_BONOS_EJECT_2006(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      P_15A_TRANSPORTE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      P_16C_CAMAS_EXTRAS(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      P_16D_TURNO_SENCILLO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      P_17A_DESC_FECT_X_VAC_SDO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_18_DESCANSOTRABAJADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      ' 20A must come before 21, because the premium's proportional path reads the vacation days
      ' that 20A stores in Cap1.
      p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
      p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
      p_20C_VACACIONSEPTIMODIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

      p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
      p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_23A_SEGURO_DE_VIDA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_25_VACACIONES_NO_DISPONIBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_26_RembolsoResponsabilidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_29A_DIF_DE_SALARIO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
      p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_31A_GRATIFICACION_ESPECIAL(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
      p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
      p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
      p_35_PROPINAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      ' Runs after 32 to 33, so the indemnity amounts exist before their exempt split.
      c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      p_40_PremioPuntualidad_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_40A_DESPENSA_C_MONTO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_41_PremioAsistencia_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      ' 44 assigns EX44 and 44A adds to it, so these two keep their order.
      p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
      p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
      p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_47_REMBOLSO_GAS_MEDI(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_48_INDEM_X_RIESGO_ENFE(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
      p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
      p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      d_57A_FONACOT2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      p_818_UNIFORME_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
      p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      ' p_890Z_AJUSTE_ runs both before and after fnAplicaPercepciones.
      fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
      p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      ' The PERC, EXEN and PGR1 totals are built here, before tax, which reads PGR1.
      c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      ' LiqPrestamos reaches only this step.
      fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

      ' The tax step receives the settlement's AplicaPagoSubs flag.
      d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
      d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
      d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

      ' Withholding 52 runs after tax and reads day concepts set at the start.
      d_52_Imss_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      d_53A_CUOTA_SIND_EXTRAORD(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      d_53B_C_SINDICAL_ORDINARIA(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      d_53C_CUOTASINDPRODEFUNCION(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_55A_PENSION_ALIMENTICIA2(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

      ' The credit withholding reads DAUS and DINCAP, which the day-count steps above set.
      d_56_CreditoInfonavit_fin(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_56C_ComplementoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
      d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
      d_58B_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      d_59_COMEDOREMPLEADOS_Fin(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_65A_Descuento_Tintoreria_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
      d_65B_Retroactivo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_65C_DescuentoLlamadas_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_65F_ReposicionTarjeta_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
      d_67B_DEUDORES_DIVERSOS2(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_69_NotasConsumo_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_73_CuotaEMME_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_85_ReposicionTarjetaVales_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_86_ReposicionTarjetaNomina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      ' Provisions run after all earnings and deductions are settled.
      c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

      ' PERC is recomputed after deductions and provisions, and then DEDU and the payment totals
      ' follow.
      c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
      c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

    Catch ex As Exception
      MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
    End Try

  End Sub


End Class
