' Computes a worker's payroll concepts for one period, writing Total, Exento and Gravado onto
' entries of the mCONCEPTOS collection keyed by codes such as "10A", "13" or "19". Several
' routines take a captured amount (Cap1, sometimes plus Cap2), add it to the running "PGR1" total
' and leave it fully in Gravado. The overtime, holiday, rest-day and Sunday routines instead split
' the amount, with Exento capped by a daily reference from gPARAMS02 (UMA_Diario or
' SalarioMinimoDf, chosen per concept). State passes through the collection itself: routines add
' into aggregate entries ("PGR1", "EX10", "EXEN"), and p_10C reads the Exento already left on
' "10", "17" and "18", so call order matters. The two private helpers return a Double array and do
' not touch the collection; all errors are shown in a message box rather than raised.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.BO

Partial Public Class CLS_CRYSTAL_MELTANIA_507
  Implements I_FORMULARIO

#Region " SUB DESCANSO "
  ''' <summary>
  ''' Splits double pay for Dias days into slots 0 (total), 1 (exempt this time), 2 (taxed) and 3
  ''' (exempt accumulated against the limit Ex), where AcumEx is the exempt amount already used. If
  ''' an exception occurs before the array is assigned, the function returns Nothing after the
  ''' message box.
  ''' </summary>
  Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

    Try

      Dim mTRABAJADORl As CLS_TRABAJADORc
      mTRABAJADORl = mTRABAJADOR

      Dim vPAGOS(4) As Double
      Dim Ex As Double

      If Dias > 0 Then
        ' The limit is five daily reference values per exempt unit, e.g. reference 100 and
        ' nExentos 1 gives Ex = 500.
        Ex = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

        ' Example: daily salary 500 and Dias 1 gives a total of 1000.
        vPAGOS(0) = mTRABAJADORl.SueldoDiario * 2 * Dias
        ' A worker at or below the daily minimum gets the whole amount exempt, and slot 2 stays 0.
        If mTRABAJADORl.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
          vPAGOS(1) = vPAGOS(0)
          vPAGOS(3) = vPAGOS(0)
        Else
          ' Half of the total is exempt up to Ex: with total 1000 and Ex 500, half is 500, so
          ' slots 1 and 2 are both 500.
          If vPAGOS(0) / 2 <= Ex Then
            vPAGOS(1) = vPAGOS(0) / 2
            vPAGOS(2) = vPAGOS(0) / 2
            vPAGOS(3) = vPAGOS(0) / 2
          Else
            vPAGOS(1) = Ex
            vPAGOS(2) = vPAGOS(0) - Ex
            vPAGOS(3) = Ex
          End If
        End If
        ' Caps the exemption across calls: with AcumEx 200, 200 + 500 = 700 exceeds 500, so slot 1
        ' becomes 300, and slot 3 is pinned at Ex. If AcumEx already exceeds Ex, slot 1 is floored
        ' at 0.
        If AcumEx + vPAGOS(3) > Ex Then
          vPAGOS(1) = Ex - AcumEx : If vPAGOS(1) < 0 Then vPAGOS(1) = 0
          vPAGOS(3) = Ex
        Else
          vPAGOS(3) = AcumEx + vPAGOS(3)
        End If

      End If

      ' When Dias is 0 or less, every slot is returned as 0.
      SUB_DESCANSO_ = vPAGOS 'FRACCION 10

    Catch ex As Exception
      MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
    End Try
  End Function

#End Region

#Region " SUB FESTIVO "
  ''' <summary>
  ''' Same split as SUB_DESCANSO_, except the nExentos argument is ignored and recomputed from Dias.
  ''' </summary>
  Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

    Try
      Dim mTRABAJADORl As CLS_TRABAJADORc
      mTRABAJADORl = mTRABAJADOR

      Dim vPAGOS(4) As Double
      Dim Ex As Double

      If Dias > 0 Then
        Dim UMA As Double
        UMA = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

        ' Rounds Dias up to whole days for the limit: 2.5 becomes 3 and 2 stays 2, so Ex =
        ' reference × 5 × 3 in the first case.
        nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
        Ex = UMA * 5 * nExentos

        vPAGOS(0) = mTRABAJADORl.SueldoDiario * 2 * Dias
        If mTRABAJADORl.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
          vPAGOS(1) = vPAGOS(0)
          vPAGOS(3) = vPAGOS(0)
        Else
          If vPAGOS(0) / 2 <= Ex Then
            vPAGOS(1) = vPAGOS(0) / 2
            vPAGOS(2) = vPAGOS(0) / 2
            vPAGOS(3) = vPAGOS(0) / 2
          Else
            vPAGOS(1) = Ex
            vPAGOS(2) = vPAGOS(0) - Ex
            vPAGOS(3) = Ex
          End If
        End If
        If AcumEx + vPAGOS(3) > Ex Then
          vPAGOS(1) = Ex - AcumEx : If vPAGOS(1) < 0 Then vPAGOS(1) = 0
          vPAGOS(3) = Ex
        Else
          vPAGOS(3) = AcumEx + vPAGOS(3)
        End If

      End If

      SUB_FESTIVO_ = vPAGOS

    Catch ex As Exception
      MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
    End Try


  End Function
#End Region

#Region "P_10A_HORAS_TRIPLES"
  ''' <summary>
  ''' Takes the captured amount for "10A", adds it to "PGR1" and leaves it fully in Gravado.
  ''' </summary>
  Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Try
      With mCONCEPTOS
        ' When "10A" is not captured, the Total already stored on the entry is kept and still
        ' added to "PGR1".
        If .Item("10A").Capturado Then
          .Item("10A").Total = .Item("10A").Cap1
        End If

        .Item("PGR1").Total += .Item("10A").Total

        .Item("10A").Exento = 0.0
        .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
    End Try

  End Function
#End Region

#Region "P_10C_HORAS_EXTRAS_FIJAS_DOBLES"
  ''' <summary>
  ''' Prices "10C" as Cap1 units of one seventh of the daily salary, doubled, and exempts part of it
  ''' up to five daily reference values.
  ''' </summary>
  Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

    Try

      With mTRABAJADOR
        With mCONCEPTOS
          If mCONCEPTOS.Item("10C").Capturado Then
            ' Example: daily salary 700 and Cap1 3 gives 3 × 100 × 2 = 600.
            .Item("10C").Total = mCONCEPTOS.Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
            .Item("10C").Exento = 0
            .Item("10C").Gravado = 0

            Dim UMA As Double
            UMA = CDbl(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim ExentoF As Double
            ExentoF = UMA * 5
            If .Item("10C").Total <> 0 Then
              ' This comparison uses the chosen reference value (UMA or minimum wage), so a salary
              ' at or under it makes all of "10C" exempt.
              If mTRABAJADOR.SueldoDiario <= UMA Then
                .Item("10C").Exento = .Item("10C").Total
                .Item("10C").Gravado = 0
              Else
                ' With reference 100, ExentoF is 500; a total of 600 has half 300 ≤ 500, so 300 is
                ' exempt and 300 is taxed.
                If .Item("10C").Total / 2 <= ExentoF Then
                  .Item("10C").Exento = .Item("10C").Total / 2
                  .Item("10C").Gravado = .Item("10C").Total / 2
                Else
                  .Item("10C").Exento = ExentoF
                  .Item("10C").Gravado = .Item("10C").Total - ExentoF
                End If
                ' VALIDACION PARA QUE CALCULOS NO EXENTOS PUEDAN EXCEDERSE
                Dim AyudasNoExentas As Double
                ' Reads the Exento values already stored on "10", "17" and "18"; if together they
                ' exceed the five-reference limit, "10C" becomes fully taxed. Those concepts must
                ' therefore be computed before this routine for the check to see them.
                AyudasNoExentas = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                If AyudasNoExentas > ExentoF Then
                  .Item("10C").Exento = 0
                  .Item("10C").Gravado = .Item("10C").Total
                End If
              End If

              ' Adds to, rather than sets, the "EX10" and "EXEN" aggregates, so they must be reset
              ' by the caller between workers.
              .Item("EX10").Total += .Item("10C").Exento
              .Item("EXEN").Total += .Item("10C").Exento
            End If
          End If
        End With
      End With

    Catch ex As Exception
      MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
    End Try

  End Function
#End Region

#Region "P_12_COMPENSACION_SALARIO"
  ''' <summary>
  ''' Takes the captured amount for "12", adds it to "PGR1" and leaves it fully taxed.
  ''' </summary>
  Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("12").Capturado Then
          .Item("12").Total = .Item("12").Cap1
        End If

        .Item("PGR1").Total += .Item("12").Total

        .Item("12").Exento = 0.0
        .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
    End Try
  End Function
#End Region

#Region "P_13_COMPENSACION_EJECUTIVA"
  ''' <summary>
  ''' Computes "13" as 13% of daily salary per counted day, capped, only for company keys "001" to
  ''' "005". The result goes into Total, Cap2 and Gravado, and is not added to "PGR1".
  ''' </summary>
  Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Dim UMA As Double
    Dim TopeCOMPEJEC As Double
    Dim DiasLab As Double
    Dim COMPEJEC As Double
    Dim DiasVac As Double = 0
    Dim DiasAusencia As Double = 0
    Dim Calcular As Boolean = False

    Try

      UMA = CDbl(IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

      With mTRABAJADOR
        With mPERIODO
          Dim DiasTOTAL As Double
          DiasTOTAL = .Dias

          With mCONCEPTOS
            ' Total is cleared first, so every early exit and every non-listed company leave "13"
            ' at 0.
            COMPEJEC = 0 : .Item("13").Total = COMPEJEC

            If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

              ' A captured nonzero Cap1 is used as is; a captured zero Cap1 with Cap3 = 1 asks for
              ' the computed value; any other captured entry pays 0. Uncaptured entries are always
              ' computed.
              If .Item("13").Capturado Then
                If mCONCEPTOS("13").Cap1 <> 0 Then
                  .Item("13").Total = mCONCEPTOS("13").Cap1
                  COMPEJEC = .Item("13").Total
                ElseIf mCONCEPTOS("13").Cap3 = 1 Then
                  Calcular = True
                Else
                  COMPEJEC = 0
                  .Item("13").Total = COMPEJEC
                End If
              Else
                Calcular = True
              End If

              If Calcular Then
                ' Doubles single quotes in the worker key so it fits the DataTable filter string
                ' literal.
                Dim vDATOS As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                Dim AplicaCOMPEJEC As Boolean = False
                If vDATOS.Length > 0 Then
                  ' A DBNull flag counts as False, so the worker gets no computed amount.
                  AplicaCOMPEJEC = CBool(IIf(Not IsDBNull(vDATOS(0).Item("COMP_EJECUTIVA")), vDATOS(0).Item("COMP_EJECUTIVA"), False))
                End If
                If AplicaCOMPEJEC Then
                  ' Wraps both the worker key and the space-stripped list in commas, so "1"
                  ' matches only the exact entry "1" and not "10". A match exits with Total 0 and
                  ' Exento/Gravado left as they were.
                  If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                    Exit Function
                  End If
                  If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                    Exit Function
                  End If

                  DiasLab = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                  DiasVac = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                  DiasAusencia = .Item("DAUS").Total
                  ' Counted days are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus DIASO,
                  ' clamped at 0.
                  DiasLab = .Item("DVIG").Total + DiasVac - DiasAusencia
                  DiasLab += .Item("DIASO").Total
                  If DiasLab <= 0 Then
                    DiasLab = 0
                  End If

                  ' The cap reduces to UMA × 1.3 × days. With UMA 100 and 15 days, the cap is
                  ' 1950; daily salary 800 gives 800 × 0.13 × 15 = 1560, under the cap, while 2000
                  ' gives 3900, cut to 1950.
                  TopeCOMPEJEC = UMA * 10 * 30 * 0.13 / 30 * DiasLab
                  COMPEJEC = mTRABAJADOR.SueldoDiario * 0.13 * DiasLab
                  If COMPEJEC > TopeCOMPEJEC Then
                    COMPEJEC = TopeCOMPEJEC
                  End If

                  .Item("13").Cap2 = COMPEJEC
                  .Item("13").Total = COMPEJEC
                End If
              End If

              ' Gravado takes COMPEJEC, which holds the captured Cap1, the computed value or 0,
              ' depending on the path taken.
              .Item("13").Exento = 0.0
              .Item("13").Gravado = COMPEJEC
            End If

          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
    End Try

  End Function
#End Region

#Region "P_13A_COMPENSACION_EJECUTIVA"
  ''' <summary>
  ''' Takes the captured amount for "13A", adds it to "PGR1" and leaves it fully taxed.
  ''' </summary>
  Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("13A").Capturado Then
          .Item("13A").Total = .Item("13A").Cap1
        End If

        .Item("PGR1").Total += .Item("13A").Total

        .Item("13A").Exento = 0.0
        .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
    End Try
  End Function
#End Region

#Region "P_14_COMPENSACION_RENTA"
  Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Keyed on a nonzero Cap1 rather than on Capturado; otherwise the existing Total is kept
        ' and added to "PGR1".
        If .Item("14").Cap1 <> 0 Then
          .Item("14").Total = .Item("14").Cap1
        End If

        .Item("PGR1").Total += .Item("14").Total

        .Item("14").Exento = 0.0
        .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
    End Try

  End Function
#End Region

#Region "P_15_TURNOS_DOBLES"
  ''' <summary>
  ''' Pays "15" as Cap1 days at twice the daily salary plus Cap2, all taxed and added to "PGR1".
  ''' </summary>
  Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try
      With mCONCEPTOS
        If .Item("15").Capturado Then
          If mCONCEPTOS.Item("15").Cap1 <> 0 Then
            .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
          Else
            .Item("15").Total = 0
          End If
        Else
          ' Both branches give Cap1 × 2 × daily salary, which is 0 when Cap1 is 0. Example: salary
          ' 500, Cap1 2 and Cap2 100 give 2100.
          .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
        End If
        .Item("15").Total += .Item("15").Cap2
        .Item("PGR1").Total += .Item("15").Total

        .Item("15").Exento = 0.0
        .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
    End Try

  End Function
#End Region

#Region "P_16_DEVOLUCION FONACOT"
  ''' <summary>
  ''' Sets "16" fully exempt and does not add it to "PGR1".
  ''' </summary>
  Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          ' When captured, a nonzero Cap1 is read as days at the daily salary; otherwise Cap2 is
          ' taken as the amount. Uncaptured entries keep their existing Total.
          If .Item("16").Capturado Then
            If mCONCEPTOS.Item("16").Cap1 <> 0 Then
              mCONCEPTOS.Item("16").Total = mCONCEPTOS.Item("16").Cap1 * mTRABAJADOR.SueldoDiario
            Else
              mCONCEPTOS.Item("16").Total = mCONCEPTOS.Item("16").Cap2
            End If
          End If
          mCONCEPTOS.Item("16").Exento = mCONCEPTOS.Item("16").Total
          mCONCEPTOS.Item("16").Gravado = 0
        End With
      End With

    Catch ex As Exception
      MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
    End Try

  End Function
#End Region

#Region "P_16A_COMPENSACION_GRATIFICACION"
  ''' <summary>
  ''' Sets "16A" from Cap1 when captured, then adds Cap2 on top of whatever Total holds, so an
  ''' uncaptured entry grows by Cap2 on each call.
  ''' </summary>
  Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("16A").Capturado Then
          .Item("16A").Total = .Item("16A").Cap1
        End If
        .Item("16A").Total += .Item("16A").Cap2

        .Item("PGR1").Total += .Item("16A").Total

        .Item("16A").Exento = 0.0
        .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
    End Try
  End Function
#End Region

#Region "P_16B_COMPENSACION_TEMPORAL"
  ''' <summary>
  ''' Same pattern as "16A": Cap1 when captured, plus Cap2, added to "PGR1" and fully taxed.
  ''' </summary>
  Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("16B").Capturado Then
          .Item("16B").Total = .Item("16B").Cap1
        End If
        .Item("16B").Total += .Item("16B").Cap2

        .Item("PGR1").Total += .Item("16B").Total

        .Item("16B").Exento = 0.0
        .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
    End Try
  End Function
#End Region

#Region "P_17B_FESTIVO_SINDICAL"
  ''' <summary>
  ''' Same pattern as "16A" for "17B", with the whole amount taxed.
  ''' </summary>
  Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("17B").Capturado Then
          .Item("17B").Total = .Item("17B").Cap1
        End If
        .Item("17B").Total += .Item("17B").Cap2

        .Item("PGR1").Total += .Item("17B").Total

        .Item("17B").Exento = 0.0
        .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
    End Try


  End Function
#End Region

#Region "P_17_FESTIVOTRABAJADO"
  ''' <summary>
  ''' Pays "17" as Cap1 days at double salary plus Cap2. Half is exempt, capped at five reference
  ''' values for fewer than 2 days and at ten otherwise.
  ''' </summary>
  Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim UMA As Double

      With mTRABAJADOR
        With mCONCEPTOS
          UMA = CDbl(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

          .Item("17").Total = ((.Item("17").Cap1 * mTRABAJADOR.SueldoDiario) * 2) + .Item("17").Cap2
          .Item("PGR1").Total += .Item("17").Total

          .Item("17").Exento = 0.0
          ' Example with reference 100: daily salary 400 and Cap1 1 gives 800, half 400 ≤ 500, so
          ' 400 is exempt; Cap1 3 gives 2400, half 1200 > 1000, so the exemption is 1000.
          If .Item("17").Cap1 < 2 Then
            If .Item("17").Total / 2 > UMA * 5 Then
              .Item("17").Exento = UMA * 5
            Else
              .Item("17").Exento = .Item("17").Total / 2
            End If
          Else
            If .Item("17").Total / 2 > UMA * 10 Then
              .Item("17").Exento = UMA * 10
            Else
              .Item("17").Exento = .Item("17").Total / 2
            End If
          End If
          ' "EX17" is overwritten, not accumulated, so it holds only this concept's exemption;
          ' p_10C later reads "17".Exento.
          .Item("EX17").Total = .Item("17").Exento
          .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
        End With
      End With

    Catch ex As Exception
      MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
    End Try
  End Function
#End Region

#Region "P_18_DESCANSOTRABAJADO"
  ''' <summary>
  ''' Same rule as p_17 applied to "18", and its exemption is also read by p_10C.
  ''' </summary>
  Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim UMA As Double

      With mTRABAJADOR
        With mCONCEPTOS
          UMA = CDbl(IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

          .Item("18").Total = ((.Item("18").Cap1 * mTRABAJADOR.SueldoDiario) * 2) + .Item("18").Cap2
          .Item("PGR1").Total += .Item("18").Total

          .Item("18").Exento = 0.0
          If .Item("18").Cap1 < 2 Then
            If .Item("18").Total / 2 > UMA * 5 Then
              .Item("18").Exento = UMA * 5
            Else
              .Item("18").Exento = .Item("18").Total / 2
            End If
          Else
            If .Item("18").Total / 2 > UMA * 10 Then
              .Item("18").Exento = UMA * 10
            Else
              .Item("18").Exento = .Item("18").Total / 2
            End If
          End If
          ' "EX18" is overwritten with this concept's exemption.
          .Item("EX18").Total = .Item("18").Exento
          .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
    End Try
  End Function
#End Region

#Region "P_19_PRIMA_DOMINICAL"
  ''' <summary>
  ''' Sunday premium: days × daily salary × PrimaDominical, exempt up to one reference value per
  ''' day. The result is written to "19" and "EX19" but not to "PGR1".
  ''' </summary>
  Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          ' If the entry is captured but both Cap1 and Cap2 are 0, neither inner branch runs and
          ' nothing is changed.
          If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then
            Dim UMA As Double
            ' A nonzero Cap2 takes precedence over Cap1 and skips the exclusion checks applied in
            ' the Cap1 branch.
            If .Item("19").Cap2 <> 0 Then
              .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
              UMA = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
              ' Example with rate 0.25 and reference 100: salary 500 and 2 days give 250; the
              ' limit is 200, so 200 is exempt and 50 taxed.
              If .Item("19").Total > UMA * .Item("19").Cap2 Then
                .Item("EX19").Total = UMA * .Item("19").Cap2
                .Item("19").Exento = UMA * .Item("19").Cap2
                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
              Else
                .Item("EX19").Total = .Item("19").Total
                .Item("19").Exento = .Item("19").Total
                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
              End If
            ElseIf .Item("19").Cap1 <> 0 Then
              ' The key is searched as ",key," in the raw parameter string, so the first and last
              ' entries match only if the list itself starts and ends with commas.
              If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                .Item("19").Capturado = False : Exit Function
              End If
              If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                .Item("19").Capturado = False : Exit Function
              End If
              If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                .Item("19").Capturado = False : Exit Function
              End If
              ' A worker resting on Sunday is excluded; like the list checks, this exits with
              ' Capturado cleared and Total left unchanged.
              If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                .Item("19").Capturado = False : Exit Function
              End If
              ' Same formula as the Cap2 branch, with Cap1 as the day count.
              .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
              UMA = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
              If .Item("19").Total > UMA * .Item("19").Cap1 Then
                .Item("EX19").Total = UMA * .Item("19").Cap1
                .Item("19").Exento = UMA * .Item("19").Cap1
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
#End Region
End Class
