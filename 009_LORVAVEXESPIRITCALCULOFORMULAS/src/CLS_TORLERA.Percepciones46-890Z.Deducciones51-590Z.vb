' Computes payroll concept totals for one worker and period by reading and writing entries of a
' CLS_COLLECTION_CONCEPTOS keyed by concept codes, with captured values (Capturado, Cap1, Cap2,
' Cap3) taking precedence over calculated ones. The p_ methods set perception totals, and p_50 and
' p_56B also add their amounts into "PGR1", which d_51_ISPT_, d_51_ISPT_Proyecta and d_51_ISPT_SA_
' read as their base, so those perception methods must run first for their amounts to be taxed.
' Those ISPT methods derive "IMP1" and "CRED" (and in SA_ "SUBS") from rows returned by
' CLS_TABLAS_IMPUESTOS, then put the net into "51" when positive or "51A" when negative. The
' REGLAMENTO methods compute "51B" and "51C" from a monthly salary built from SueldoDiario,
' monthly accumulations come from mANUALES, and global settings come from gPARAMS02. Every method
' catches its own exceptions and shows them in a message box, so a failure leaves whatever totals
' were already written and the run carries on.
Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

  ''' <summary>
  ''' Runs only when gPARAMS02.Subsidio_Incap is treated as true (non-zero). The total comes from
  ''' the first non-zero capture: Cap1 is multiplied by 40% of SueldoDiario, Cap2 by the full
  ''' SueldoDiario, and Cap3 is taken as is. For example, SueldoDiario 500 with Cap1 3 gives 500 *
  ''' 0.4 * 3 = 600, while Cap2 3 gives 1500. Unlike p_50 and p_56B, nothing is added to "PGR1"
  ''' here.
  ''' </summary>
  Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try

      With mCONCEPTOS
        If gPARAMS02.Subsidio_Incap Then

          ' When all three captures are zero, Total keeps whatever value it already had, and the
          ' split below still copies that value.
          If .Item("46").Cap1 <> 0 Then
            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
          ElseIf .Item("46").Cap2 <> 0 Then
            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
          ElseIf .Item("46").Cap3 <> 0 Then
            .Item("46").Total = .Item("46").Cap3
          End If

          ' The setting picks the split: 1 makes the whole total taxable, and 2 makes all of it
          ' exempt. Any other non-zero value computes Total but leaves Exento and Gravado
          ' untouched.
          If gPARAMS02.Subsidio_Incap = 1 Then
            .Item("46").Exento = 0
            .Item("46").Gravado = .Item("46").Total
          End If

          If gPARAMS02.Subsidio_Incap = 2 Then
            .Item("46").Exento = .Item("46").Total
            .Item("46").Gravado = 0
          End If


        End If
      End With
    Catch ex As Exception
      MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the total and treats it as fully taxable.
  ''' Adding it to "PGR1" is what lets the ISPT methods include it, so this must run before them.
  ''' Because the addition uses +=, calling this twice in one calculation adds the amount twice.
  ''' </summary>
  Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try

      With mCONCEPTOS
        If .Item("50").Cap1 <> 0 Then
          .Item("50").Total = .Item("50").Cap1
        ElseIf .Item("50").Cap2 <> 0 Then
          .Item("50").Total = .Item("50").Cap2
        ElseIf .Item("50").Cap3 <> 0 Then
          .Item("50").Total = .Item("50").Cap3
        End If

        ' If no capture is set, the total already on "50" is still added to "PGR1".
        .Item("PGR1").Total += .Item("50").Total
        .Item("50").Exento = 0
        .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same pattern as p_50 for "56B": the first non-zero capture becomes the total, it is fully
  ''' taxable, and it is accumulated into "PGR1".
  ''' </summary>
  Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

    Try


      With mCONCEPTOS
        If .Item("56B").Cap1 <> 0 Then
          .Item("56B").Total = .Item("56B").Cap1
        ElseIf .Item("56B").Cap2 <> 0 Then
          .Item("56B").Total = .Item("56B").Cap2
        ElseIf .Item("56B").Cap3 <> 0 Then
          .Item("56B").Total = .Item("56B").Cap3
        End If

        .Item("PGR1").Total += .Item("56B").Total
        .Item("56B").Exento = 0
        .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Copies Cap1 to "890Z" only when the concept is marked captured; otherwise Total is left alone.
  ''' When either "890Z" or "590Z" is captured and either has a non-zero Cap1, d_51x_REGLAMENTO_86_
  ''' also drops its aguinaldo part.
  ''' </summary>
  Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try

      With mCONCEPTOS
        If .Item("890Z").Capturado Then
          .Item("890Z").Total = .Item("890Z").Cap1
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Mirror of p_890Z_AJUSTE_ for "590Z": Cap1 becomes the total only when the concept is captured.
  ''' </summary>
  Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("590Z").Capturado Then
          .Item("590Z").Total = .Item("590Z").Cap1
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Computes "51B" from up to three concepts whose Reglamento is 86: "08A", "31" net of "EX31",
  ''' and "31A". Each amount is spread to a 30.4-day share of a year and added to a 30-day salary.
  ''' The extra tax that share causes is turned into a rate, which is applied to the whole amount. A
  ''' captured "51B" skips all of this and uses Cap1.
  ''' </summary>
  Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim wconceptos As CLS_COLLECTION_CONCEPTOS
    Dim SINOREMANUAL As Double, EXCENTO As Double, BASEISPT As Double
    Dim ISPTMANUAL As Double, GRAVADONETO As Double
    Dim FACTOR As Double
    Dim TotalDias As Integer
    Dim IMPONETO As New CLS_IMPUESTOS
    Dim ImpuestoNP As New CLS_IMPUESTOS
    Dim ImpuestoNT As New CLS_IMPUESTOS

    Try
      wconceptos = mCONCEPTOS


      TotalDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

      ' The base monthly salary is 30 days of SueldoDiario, e.g. 400 * 30 = 12000. IMPONETO holds
      ' the tax on it, so each concept can measure only the extra tax it adds.
      SINOREMANUAL = mTRABAJADOR.SueldoDiario * 30
      Dim IsptXAguinaldo As Double = 0
      Dim IsptXPTU As Double = 0

      IMPONETO.CalculoReglamento113SinSubsEmp_(SINOREMANUAL)
      If wconceptos.Item("51B").Capturado Then
        wconceptos.Item("51B").Total = wconceptos.Item("51B").Cap1
      Else

        'PTU
        If wconceptos.Item("08A").Reglamento = 86 Then
          GRAVADONETO = wconceptos.Item("08A").Total
          ' Worked case: GRAVADONETO 7300 gives EXCENTO 7300 / 365 * 30.4 = 608 and BASEISPT
          ' 12608. If the tax on 12608 exceeds the tax on 12000 by 121.6, FACTOR is 121.6 / 608 =
          ' 0.2, and the PTU part is 7300 * 0.2 = 1460.
          EXCENTO = GRAVADONETO / 365 * 30.4
          BASEISPT = SINOREMANUAL + EXCENTO
          ImpuestoNP.CalculoReglamento113SinSubsEmp_(BASEISPT)
          ISPTMANUAL = ImpuestoNP.ISPT - IMPONETO.ISPT
          ' Avoids dividing by a zero share, which happens whenever the concept total is zero.
          If EXCENTO <> 0 Then
            FACTOR = ISPTMANUAL / EXCENTO
            IsptXPTU = GRAVADONETO * FACTOR
          Else
            IsptXPTU = 0
          End If
        Else
          IsptXPTU = 0
        End If

        'diferencia de aguinaldo
        If wconceptos.Item("31").Reglamento = 86 Then

          ' Only the part of "31" above "EX31" is used. Its result accumulates in IsptXAguinaldo
          ' together with the "31A" part.
          GRAVADONETO = wconceptos.Item("31").Total - wconceptos.Item("EX31").Total
          EXCENTO = GRAVADONETO / 365 * 30.4
          BASEISPT = SINOREMANUAL + EXCENTO
          ImpuestoNP.CalculoReglamento113SinSubsEmp_(BASEISPT)
          ISPTMANUAL = ImpuestoNP.ISPT - IMPONETO.ISPT
          If EXCENTO <> 0 Then
            FACTOR = ISPTMANUAL / EXCENTO
            IsptXAguinaldo += GRAVADONETO * FACTOR
          Else
            IsptXAguinaldo += 0
          End If
        Else
          IsptXAguinaldo += 0
        End If

        'prima vacacional
        If wconceptos.Item("31A").Reglamento = 86 Then

          ' The "31A" amount is used whole, with no exempt part subtracted, and adds to the same
          ' IsptXAguinaldo accumulator as "31".
          GRAVADONETO = wconceptos.Item("31A").Total
          EXCENTO = GRAVADONETO / 365 * 30.4
          BASEISPT = SINOREMANUAL + EXCENTO
          ImpuestoNP.CalculoReglamento113SinSubsEmp_(BASEISPT)
          ISPTMANUAL = ImpuestoNP.ISPT - IMPONETO.ISPT
          If EXCENTO <> 0 Then
            FACTOR = ISPTMANUAL / EXCENTO
            IsptXAguinaldo += GRAVADONETO * FACTOR
          Else
            IsptXAguinaldo += 0
          End If
        Else
          IsptXAguinaldo += 0
        End If

        'ACUMULACION (PTU+AGUINALDO+PRIMAVACA)
        wconceptos.Item("51B").Total = IsptXAguinaldo + IsptXPTU

        ' A negative concept total gives a lower base and a negative part, so the combined result
        ' is floored at zero.
        If wconceptos.Item("51B").Total < 0 Then wconceptos.Item("51B").Total = 0
      End If
    Catch ex As Exception
      MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
    End Try

  End Function
  ''' <summary>
  ''' Delegates the whole calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla with the same
  ''' worker, period and concepts. Because it is Overridable, a derived class can replace it.
  ''' </summary>
  Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Call MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
    End Try

  End Function
  ''' <summary>
  ''' Projects the period's taxable income to a monthly figure, looks up tax and credit rows, scales
  ''' them back to the days worked, and splits the net into "51" or "51A". Inside the nested With
  ''' blocks the innermost target is mANUALES, so every bare .Item reads accumulated monthly values
  ''' from mANUALES. Current-period values are always read and written through mCONCEPTOS
  ''' explicitly.
  ''' </summary>
  Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


    Dim Limiteinferior As Double, CuotaFija As Double, Excedente As Double
    Dim ISPT As Double, GRAVADO As Double
    Dim Credito As Double
    Dim DifISPT As Double
    Dim TotalDiasProyecta As Double
    Dim TotalDiasTrabajados As Double
    Dim TotalDiasTrabajadosm As Double
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            With mANUALES


              ' Days worked this period are the sum of five day concepts minus "DAUS". The same
              ' sum over mANUALES gives the days already accumulated this month.
              TotalDiasProyecta = gPARAMS02.DiasProyecta
              TotalDiasTrabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total
              TotalDiasTrabajados -= mCONCEPTOS.Item("DAUS").Total

              TotalDiasTrabajadosm = .Item("DVIG").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("DIASC").AcumuladoMensual
              TotalDiasTrabajadosm -= .Item("DAUS").AcumuladoMensual
              If mCONCEPTOS.Item("PGR1").Total > 0 Then
                ' At month end the real monthly total is known: accumulated plus current "PGR1"
                ' and "PSGR". Otherwise that total is averaged over accumulated plus current days
                ' and projected to DiasProyecta. For example, 9000 over 14 + 7 = 21 days with
                ' DiasProyecta 30.4 gives 9000 / 21 * 30.4 = 13028.57. Zero or negative current
                ' days give zero.
                If mPERIODO.IsMesFin Then
                  GRAVADO = IIf(TotalDiasTrabajados > 0, .Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + .Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total, 0)
                Else
                  GRAVADO = IIf(TotalDiasTrabajados > 0, (.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + .Item("PSGR").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total) / (TotalDiasTrabajadosm + TotalDiasTrabajados) * TotalDiasProyecta, 0)
                End If

                ' A non-zero capture on "PGR1" replaces both the total and the base, and the
                ' captured amount is taxed as is, with no projection.
                If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                  mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                  GRAVADO = mCONCEPTOS.Item("PGR1").Total
                ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                  mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                  GRAVADO = mCONCEPTOS.Item("PGR1").Total
                ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                  mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                  GRAVADO = mCONCEPTOS.Item("PGR1").Total
                End If

                'TABULADOR 113.........
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVADO)
                'Tabulador 114...
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVADO)
                'TABULADOR 115...
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVADO)


                ' Table formula: (base - LimiteInferior) * Excedente percent + CuotaFija. For
                ' example, base 13028.57 with lower limit 10000, 10 percent and fixed fee 500
                ' gives 3028.57 * 0.1 + 500 = 802.86.
                Limiteinferior = Tabla113.LimiteInferior
                CuotaFija = Tabla113.CuotaFija
                Excedente = Tabla113.Excedente / 100
                ISPT = ((GRAVADO - Limiteinferior) * Excedente) + CuotaFija
                ' At month end, the tax already accumulated this month is subtracted so that this
                ' period settles the difference. In other periods the monthly tax is prorated by
                ' days, e.g. 802.86 / 30.4 * 7 = 184.87.
                If mPERIODO.IsMesFin Then
                  ISPT -= .Item("IMP1").AcumuladoMensual
                Else
                  ISPT = ISPT / TotalDiasProyecta * TotalDiasTrabajados
                End If
                mCONCEPTOS.Item("IMP1").Total = ISPT

                ' A captured "IMP1" takes Cap1 after the computation, so the calculated figure is
                ' discarded.
                If mCONCEPTOS.Item("IMP1").Capturado Then
                  mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                End If

                mCONCEPTOS.Item("SUBS").Total = 0

                ' The credit is the CuotaFija of the row from GetTablaImpuestos115. At month end
                ' the credit already accumulated is subtracted and the rest is prorated over
                ' mPERIODO.Dias. In other periods it is prorated over DiasProyecta, like the tax.
                Credito = Tabla115.CuotaFija
                If mPERIODO.IsMesFin Then
                  Credito -= .Item("CRED").AcumuladoMensual

                  Credito = Credito / mPERIODO.Dias * TotalDiasTrabajados
                Else

                  Credito = Credito / TotalDiasProyecta * TotalDiasTrabajados
                End If
                mCONCEPTOS.Item("CRED").Total = Credito

                If mCONCEPTOS.Item("CRED").Capturado Then
                  mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                End If
              Else
                mCONCEPTOS.Item("IMP1").Total = 0
                mCONCEPTOS.Item("SUBS").Total = 0
                mCONCEPTOS.Item("CRED").Total = 0
              End If

              ' A positive net goes to "51", and a negative net goes to "51A" as a negative value.
              ' When the net is exactly zero neither total is written, so both keep their prior
              ' values.
              DifISPT = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

              If DifISPT > 0 Then
                mCONCEPTOS.Item("51").Total = DifISPT
                mCONCEPTOS.Item("51A").Total = 0
              ElseIf DifISPT < 0 Then
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = DifISPT
              End If

              ' This month-end step handles an "IMP1" that came out negative, which happens when
              ' more tax was accumulated than the monthly total calls for. PLAZOACTUAL counts
              ' current plus accumulated days, minus absences and minus the absolute value of
              ' "DINCAP", so a negative incapacity count still reduces the days. "DIASC" is not
              ' counted here.
              If mPERIODO.IsMesFin And mCONCEPTOS.Item("PERC").Total > 0 Then


                Dim DiasMes As Integer
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim PLAZOACTUAL As Double = 0
                PLAZOACTUAL += mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total
                PLAZOACTUAL -= (mCONCEPTOS.Item("DAUS").Total + IIf(mCONCEPTOS.Item("DINCAP").Total < 0, mCONCEPTOS.Item("DINCAP").Total * -1, mCONCEPTOS.Item("DINCAP").Total))
                PLAZOACTUAL += .Item("DVIG").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual + .Item("DVAC").AcumuladoMensual
                PLAZOACTUAL -= (.Item("DAUS").AcumuladoMensual + IIf(.Item("DINCAP").AcumuladoMensual < 0, .Item("DINCAP").AcumuladoMensual * -1, .Item("DINCAP").AcumuladoMensual))
                ' With Aplica_Dev_ISR, the negative tax moves to "800" as a positive amount, and
                ' "51A" becomes the credit prorated over the month's days. For example, "CRED"
                ' 300, a 30-day month and PLAZOACTUAL 27 give 300 / 30 * 27 * -1 = -270. Without
                ' Aplica_Dev_ISR, tax, credit and both split totals are zeroed.
                If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                  mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * -1
                  mCONCEPTOS.Item("51").Total = 0
                  mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("CRED").Total / DiasMes * PLAZOACTUAL * -1
                  If mCONCEPTOS.Item("PERC").Total <= 0 Then
                    mCONCEPTOS.Item("IMP1").Total = 0
                    mCONCEPTOS.Item("CRED").Total = 0
                    mCONCEPTOS.Item("800").Total = 0
                  End If

                ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                  mCONCEPTOS.Item("IMP1").Total = 0
                  mCONCEPTOS.Item("CRED").Total = 0
                  mCONCEPTOS.Item("51").Total = 0
                  mCONCEPTOS.Item("51A").Total = 0

                End If
              End If

              ' Captured overrides come last, so they win over every calculation. "51A" is checked
              ' second, so if both are captured, "51A" keeps its Cap1 and "51" ends at zero.
              If mCONCEPTOS.Item("51").Capturado Then
                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                mCONCEPTOS.Item("51A").Total = 0
              End If
              If mCONCEPTOS.Item("51A").Capturado Then
                mCONCEPTOS.Item("51").Total = 0
                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
              End If
            End With
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try

  End Function
  ''' <summary>
  ''' Builds the month's taxable income from the current "PGR1" repeated over the remaining periods
  ''' plus what mANUALES has accumulated. It then computes the monthly tax and credit, net of what
  ''' was already taken this month, and spreads the remainder evenly over the remaining periods.
  ''' </summary>
  Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Dim Limiteinferior As Double, CuotaFija As Double, Excedente As Double
    Dim ISPT As Double, GRAVADO As Double, SEMANAS As Integer
    Dim Credito As Double, DifISPT As Double
    Dim TablaImptos113 As CLS_TABLAS_IMPUESTOS
    Dim TablaImptos115 As CLS_TABLAS_IMPUESTOS
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            With mANUALES
              ' The remaining periods include the current one: with SecuenciasMes 4 and
              ' SecuenciaActual 2, SEMANAS is 3. A count of zero or less is raised to 1, so the
              ' later division by SEMANAS never divides by zero.
              SEMANAS = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
              If SEMANAS <= 0 Then SEMANAS = 1

              If mCONCEPTOS.Item("PGR1").Capturado Then
                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                GRAVADO = mCONCEPTOS.Item("PGR1").Total
              Else
                ' Example: "PGR1" 2500 with SEMANAS 3 and 2500 accumulated gives 2500 * 3 + 2500 =
                ' 10000. A captured "PGR1" is taken as the full monthly base, with nothing added
                ' to it.
                GRAVADO = (mCONCEPTOS.Item("PGR1").Total * SEMANAS) + mANUALES.Item("PGR1").AcumuladoMensual
              End If


              ' This test runs after the capture, so a captured amount decides the branch. Zero or
              ' negative income zeroes "IMP1", "CRED" and "SUBS".
              If mCONCEPTOS.Item("PGR1").Total > 0 Then
                TablaImptos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVADO)
                'Tabulador 114...
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVADO)
                'TABULADOR 115...
                TablaImptos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVADO)


                If mCONCEPTOS.Item("IMP1").Capturado Then
                  mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                Else

                  Limiteinferior = TablaImptos113.LimiteInferior
                  CuotaFija = TablaImptos113.CuotaFija
                  Excedente = TablaImptos113.Excedente / 100
                  ISPT = ((GRAVADO - Limiteinferior) * Excedente) + CuotaFija
                  ' The result is the tax on the projected month minus the tax already
                  ' accumulated. For example, if the table gives 1200 and 400 was accumulated, 800
                  ' remains, and with SEMANAS 3 this period carries 800 / 3 = 266.67.
                  mCONCEPTOS.Item("IMP1").Total = ISPT - mANUALES.Item("IMP1").AcumuladoMensual
                End If


                If mCONCEPTOS.Item("CRED").Capturado Then
                  mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                Else

                  Credito = TablaImptos115.CuotaFija
                  mCONCEPTOS.Item("CRED").Total = Credito - mANUALES.Item("CRED").AcumuladoMensual

                End If

                ' The division runs after any capture, so captured "IMP1" and "CRED" amounts are
                ' also split by SEMANAS.
                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Total / SEMANAS
                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Total / SEMANAS

              Else
                mCONCEPTOS.Item("IMP1").Total = 0
                mCONCEPTOS.Item("CRED").Total = 0
                mCONCEPTOS.Item("SUBS").Total = 0
              End If
            End With
          End With
        End With
      End With

      ' Same split rule as d_51_ISPT_: a net of zero writes neither "51" nor "51A".
      DifISPT = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

      If DifISPT > 0 Then
        mCONCEPTOS.Item("51").Total = DifISPT
        mCONCEPTOS.Item("51A").Total = 0
      ElseIf DifISPT < 0 Then
        mCONCEPTOS.Item("51").Total = 0
        mCONCEPTOS.Item("51A").Total = DifISPT
      End If

      ' A captured "51" takes the first non-zero of Cap1, Cap2 and Cap3, keeps the computed total
      ' if all three are zero, and clears "51A". The "51A" block runs second, so it wins when both
      ' are captured.
      If mCONCEPTOS.Item("51").Capturado Then
        If mCONCEPTOS.Item("51").Cap1 <> 0 Then
          mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
        ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
          mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
        ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
          mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
        End If
        mCONCEPTOS.Item("51A").Total = 0
      End If

      If mCONCEPTOS.Item("51A").Capturado Then
        If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
          mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
        ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
          mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
        ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
          mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
        End If
        mCONCEPTOS.Item("51").Total = 0
      End If

    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Hands the calculation and the Operacion string to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto
  ''' unchanged.
  ''' </summary>
  Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
    Try
      MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' Converts the period's "PGR1" to a monthly figure over 30.4166 days. On that figure it computes
  ''' tax, a subsidy split into "SUBS" and "SUBN", and a credit, then prorates each back to the days
  ''' in "DNOM" plus "DPEND". The net of tax minus subsidy and credit goes to "51" or "51A".
  ''' </summary>
  Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Dim LimiteinferiorA113 As Double, LimiteinferiorB113 As Double
    Dim CuotaFijaA113 As Double, CuotaFijaB113 As Double
    Dim ExcedenteA113 As Double, ExcedenteB113 As Double
    Dim ISPTA113 As Double, GRAVADOA113 As Double, SUBSIDIOB113 As Double
    Dim CreditoB114 As Double, DifISPT As Double
    Dim TotalDiasProyecta As Double
    Dim TablaImptos113 As CLS_TABLAS_IMPUESTOS
    Dim TablaImptos114 As CLS_TABLAS_IMPUESTOS
    Dim TablaImptos115 As CLS_TABLAS_IMPUESTOS

    Try
      With mTRABAJADOR
        With mCONCEPTOS
          TotalDiasProyecta = gPARAMS02.DiasProyecta
          ' The projection always uses 30.4166, replacing the value just read from
          ' gPARAMS02.DiasProyecta.
          TotalDiasProyecta = 30.4166
          Dim TotalDiasTrabajados As Double = .Item("DNOM").Total + .Item("DPEND").Total
          ' Example: "PGR1" 3000 over 15 days gives 3000 / 15 * 30.4166 = 6083.32. With zero days,
          ' the Double division yields Infinity or NaN instead of throwing, and the zero-days
          ' check further down resets the figure to zero.
          GRAVADOA113 = (.Item("PGR1").Total / TotalDiasTrabajados) * TotalDiasProyecta

          ' Any non-zero capture on "PGR1" replaces the total before the same conversion is
          ' repeated; no Capturado flag is checked here.
          If .Item("PGR1").Cap1 <> 0 Then
            .Item("PGR1").Total = .Item("PGR1").Cap1
            GRAVADOA113 = (.Item("PGR1").Total / TotalDiasTrabajados) * TotalDiasProyecta
          ElseIf .Item("PGR1").Cap2 <> 0 Then
            .Item("PGR1").Total = .Item("PGR1").Cap2
            GRAVADOA113 = (.Item("PGR1").Total / TotalDiasTrabajados) * TotalDiasProyecta
          ElseIf .Item("PGR1").Cap3 <> 0 Then
            .Item("PGR1").Total = .Item("PGR1").Cap3
            GRAVADOA113 = (.Item("PGR1").Total / TotalDiasTrabajados) * TotalDiasProyecta
          End If

          If TotalDiasTrabajados = 0 Then GRAVADOA113 = 0

          'Tabulador 113...
          TablaImptos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(GRAVADOA113)
          'Tabulador 114...
          TablaImptos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(GRAVADOA113)
          'TABULADOR 115...
          TablaImptos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(GRAVADOA113)
          LimiteinferiorA113 = TablaImptos113.LimiteInferior
          CuotaFijaA113 = TablaImptos113.CuotaFija
          ExcedenteA113 = TablaImptos113.Excedente / 100
          ISPTA113 = ((GRAVADOA113 - LimiteinferiorA113) * ExcedenteA113) + CuotaFijaA113
          ' The monthly tax is prorated back to the period: monthly tax 600 / 30.4166 * 15 days is
          ' 295.89. Zero days makes this total, and every other prorated total here, zero.
          mCONCEPTOS.Item("IMP1").Total = (ISPTA113 / TotalDiasProyecta) * TotalDiasTrabajados
          If mCONCEPTOS.Item("IMP1").Capturado Then
            If mCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
              mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
            ElseIf mCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
              mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap2
            ElseIf mCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
              mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap3
            End If
          End If


          LimiteinferiorB113 = TablaImptos114.LimiteInferior
          CuotaFijaB113 = TablaImptos114.CuotaFija
          ExcedenteB113 = TablaImptos114.Excedente / 100
          ' The subsidy multiplies the excess over the GetTablaImpuestos114 row's lower limit by
          ' both the 113 and 114 percentages, adds that row's CuotaFija, and scales the result by
          ' gPARAMS02.FactorSubcidio. "SUBN" holds the part that FactorSubcidio leaves out, and
          ' both are prorated by days. For example, an amount of 100 with factor 0.6 gives 60 and
          ' 40 per month.
          SUBSIDIOB113 = ((((GRAVADOA113 - LimiteinferiorB113) * ExcedenteA113 * ExcedenteB113) + CuotaFijaB113) * gPARAMS02.FactorSubcidio)
          mCONCEPTOS.Item("SUBS").Total = (SUBSIDIOB113 / TotalDiasProyecta) * TotalDiasTrabajados
          mCONCEPTOS.Item("SUBN").Total = (((((GRAVADOA113 - LimiteinferiorB113) * ExcedenteA113 * ExcedenteB113) + CuotaFijaB113) - SUBSIDIOB113) / TotalDiasProyecta) * TotalDiasTrabajados
          CreditoB114 = TablaImptos115.CuotaFija
          mCONCEPTOS.Item("CRED").Total = (CreditoB114 / TotalDiasProyecta) * TotalDiasTrabajados

          ' Like "51A" further down, "CRED" is overridden by any non-zero capture without checking
          ' Capturado.
          If mCONCEPTOS.Item("CRED").Cap1 <> 0 Then
            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
          ElseIf mCONCEPTOS.Item("CRED").Cap2 <> 0 Then
            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap2
          ElseIf mCONCEPTOS.Item("CRED").Cap3 <> 0 Then
            mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap3
          End If


          ' Unlike the other methods, a zero or negative net goes to "51A", so a zero net writes 0
          ' there rather than leaving old values.
          DifISPT = mCONCEPTOS.Item("IMP1").Total - (mCONCEPTOS.Item("SUBS").Total + mCONCEPTOS.Item("CRED").Total)
          If DifISPT > 0 Then
            mCONCEPTOS.Item("51").Total = DifISPT
            mCONCEPTOS.Item("51A").Total = 0
          Else
            mCONCEPTOS.Item("51").Total = 0
            mCONCEPTOS.Item("51A").Total = DifISPT
          End If

          ' The "51" override leaves "51A" as computed, and the "51A" override does not clear
          ' "51", so captures on both can leave both totals non-zero.
          If mCONCEPTOS.Item("51").Capturado Then
            If mCONCEPTOS.Item("51").Cap1 <> 0 Then
              mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
            ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
              mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
            ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
              mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
            End If
          End If

          If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
          ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
          ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
            mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
          End If
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Computes "51B" from concepts "30" (net of "EX30"), "21" (net of "EX21") and "29", each only
  ''' when its own Reglamento is 86. It uses the same marginal method as d_51x_REGLAMENTO_86_PTU_,
  ''' but with a fixed 30-day month for both the salary and the share: 3650 spreads to 3650 / 365 *
  ''' 30 = 300.
  ''' </summary>
  Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim wconceptos As CLS_COLLECTION_CONCEPTOS
    Dim SINOREMANUAL As Double, EXCENTO As Double, BASEISPT As Double
    Dim ISPTMANUAL As Double, GRAVADONETO As Double
    Dim FACTOR As Double
    Dim IsptXAguinaldo As Double, IsptXVacaciones As Double, IsptXDiasFaltantesU As Double
    Dim TotalDias As Integer
    Dim IMPONETO As New CLS_IMPUESTOS
    Dim ImpuestoNP As New CLS_IMPUESTOS
    Dim ImpuestoNT As New CLS_IMPUESTOS

    Try
      wconceptos = mCONCEPTOS
      TotalDias = 30
      SINOREMANUAL = mTRABAJADOR.SueldoDiario * TotalDias
      IMPONETO.CalculoReglamento113SinSubsEmp_(SINOREMANUAL)
      If wconceptos.Item("30").Reglamento = 86 Then


        ' A captured "51B" sets the aguinaldo part to Cap1. The final assignment further down also
        ' takes Cap1 directly whenever "51B" is captured.
        If wconceptos.Item("51B").Capturado Then
          IsptXAguinaldo = mCONCEPTOS.Item("51B").Cap1
        Else


          GRAVADONETO = wconceptos.Item("30").Total - wconceptos.Item("EX30").Total
          EXCENTO = GRAVADONETO / 365 * TotalDias
          BASEISPT = SINOREMANUAL + EXCENTO
          ImpuestoNP.CalculoReglamento113SinSubsEmp_(BASEISPT)
          ISPTMANUAL = ImpuestoNP.ISPT - IMPONETO.ISPT
          If EXCENTO <> 0 Then
            FACTOR = ISPTMANUAL / EXCENTO
            IsptXAguinaldo = GRAVADONETO * FACTOR
          Else
            IsptXAguinaldo = 0
          End If

          ' When "890Z" or "590Z" is captured and either carries a non-zero Cap1, the aguinaldo
          ' part is dropped, and only the "21" and "29" parts remain.
          If (mCONCEPTOS.Item("890Z").Capturado Or mCONCEPTOS.Item("590Z").Capturado) And (mCONCEPTOS.Item("890Z").Cap1 <> 0 Or mCONCEPTOS.Item("590Z").Cap1 <> 0) Then
            IsptXAguinaldo = 0
          End If

        End If
      Else
        IsptXAguinaldo = 0
      End If


      If wconceptos.Item("21").Reglamento = 86 Then


        GRAVADONETO = wconceptos.Item("21").Total - wconceptos.Item("EX21").Total
        EXCENTO = GRAVADONETO / 365 * TotalDias

        BASEISPT = SINOREMANUAL + EXCENTO

        ImpuestoNT.CalculoReglamento113SinSubsEmp_(BASEISPT)
        ISPTMANUAL = ImpuestoNT.ISPT - IMPONETO.ISPT
        If EXCENTO <> 0 Then
          FACTOR = ISPTMANUAL / EXCENTO
          IsptXVacaciones = GRAVADONETO * FACTOR
        Else
          IsptXVacaciones = 0
        End If
      Else
        IsptXVacaciones = 0
      End If

      If wconceptos.Item("29").Reglamento = 86 Then
        GRAVADONETO = wconceptos.Item("29").Total
        EXCENTO = GRAVADONETO / 365 * TotalDias
        BASEISPT = SINOREMANUAL + EXCENTO
        ImpuestoNT.CalculoReglamento113SinSubsEmp_(BASEISPT)
        ISPTMANUAL = ImpuestoNT.ISPT - IMPONETO.ISPT
        If EXCENTO <> 0 Then
          FACTOR = ISPTMANUAL / EXCENTO
          IsptXDiasFaltantesU = GRAVADONETO * FACTOR
        Else
          IsptXDiasFaltantesU = 0
        End If
      Else
        IsptXDiasFaltantesU = 0
      End If
      ' The sum is floored at zero only when "51B" is not captured; a captured "51B" keeps its
      ' Cap1 even if negative.
      If wconceptos.Item("51B").Capturado Then
        wconceptos.Item("51B").Total = wconceptos.Item("51B").Cap1
      Else
        wconceptos.Item("51B").Total = IsptXAguinaldo + IsptXVacaciones + IsptXDiasFaltantesU
        If wconceptos.Item("51B").Total < 0 Then wconceptos.Item("51B").Total = 0
      End If


      ' Periods flagged IsEspecial but not IsEspecial2 keep only "51B": tax, credit and both split
      ' totals are zeroed after "51B" is set.
      If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
        mCONCEPTOS.Item("51A").Total = 0
        mCONCEPTOS.Item("51").Total = 0
        mCONCEPTOS.Item("IMP1").Total = 0
        mCONCEPTOS.Item("CRED").Total = 0
      End If


    Catch ex As Exception

      MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
    End Try


  End Function


  ''' <summary>
  ''' Sets "51C" in one of three ways: from the first non-zero capture, to zero when it is captured
  ''' with no amount, or by applying the average tax rate of a full month's salary to "PGR3". The
  ''' month length comes from the calendar month of FechaInicial.
  ''' </summary>
  Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
    Dim wCONCEPTO As CLS_CONCEPTO
    Dim DIASMES As Integer
    Dim SINOREMANUAL As Double
    Dim FACTOR As Double = 0
    Dim ISPTMANUAL As Double
    Dim IMPONETO_ As New CLS_IMPUESTOS

    Try
      wCONCEPTO = mCONCEPTOS.Item("51C")
      If wCONCEPTO.Capturado Then
        If wCONCEPTO.Cap1 <> 0 Then
          wCONCEPTO.Total = wCONCEPTO.Cap1
        ElseIf wCONCEPTO.Cap2 <> 0 Then
          wCONCEPTO.Total = wCONCEPTO.Cap2
        ElseIf wCONCEPTO.Cap3 <> 0 Then
          wCONCEPTO.Total = wCONCEPTO.Cap3
        Else
          wCONCEPTO.Total = 0
        End If
      Else
        ' Example: SueldoDiario 300 in a 31-day month gives 9300. If CalculoReglamento113_ yields
        ' ISPT 930, FACTOR is 0.1, and a "PGR3" of 2000 gives 200. This uses CalculoReglamento113_
        ' rather than the SinSubsEmp_ variant, and an average rate rather than the marginal one
        ' used by the Reglamento 86 methods.
        DIASMES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
        SINOREMANUAL = mTRABAJADOR.SueldoDiario * DIASMES
        IMPONETO_.CalculoReglamento113_(SINOREMANUAL)
        FACTOR = IMPONETO_.ISPT / SINOREMANUAL
        ISPTMANUAL = mCONCEPTOS.Item("PGR3").Total * FACTOR
        wCONCEPTO.Total = ISPTMANUAL
      End If

    Catch ex As Exception
      MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
    End Try
  End Function

End Class
