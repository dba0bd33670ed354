' Computes the tax, subsidy, credit and adjustment concepts in the 51 family for one worker and
' period, writing the results into the Total, and sometimes the Exento, Gravado and Saldo, fields
' of the concepts collection passed in. Most methods let a captured value win over the computed
' one, taking the first nonzero of Cap1, Cap2 and Cap3, or only Cap1. d_51_ISPT_SA_ projects the
' period to a month, reads three tax tables and splits the net tax into 51 or 51A, while the
' reglamento methods use CLS_IMPUESTOS to spread tax over annual items. Some methods read totals
' written by others (51F reads 51J, and 51J and 51G read 01A), so the call order matters. Every
' method catches its own exceptions and shows a message box without rethrowing, so a failure can
' leave the collection partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_SFO : Implements I_FORMULARIO

  ''' <summary>
  ''' The whole calculation is delegated to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, which
  ''' receives both the period concepts and the annual concepts plus the Operacion string; nothing
  ''' is computed or returned here.
  ''' </summary>
  Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
    Try
      MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Gets the period's tax in four steps: it projects PGR1 to a month, prices that amount with the
  ''' 113, 114 and 115 tables, scales each monthly figure back to the period by dividing by Dias and
  ''' multiplying by Nomina, and then nets IMP1 against SUBS and CRED. Captured values can replace
  ''' PGR1, IMP1, CRED, 51 and 51A along the way.
  ''' </summary>
  Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim mTemp As CLS_TRABAJADORc
    Try
      ' mTemp holds the worker so the Catch block can include the worker's Clave in its message.
      mTemp = mTRABAJADOR

      With mCONCEPTOS
        Dim Dias As Double = gPARAMS02.DiasProyecta
        ' The projection always uses 30.4166 days, because this assignment replaces the value just
        ' read from gPARAMS02.DiasProyecta.
        Dias = 30.4166
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim PorcentajeExcedente As Double
        Dim PorcentajeExcedente114 As Double
        Dim ImpuestoMarginal As Double
        Dim ImpuestoTotal As Double
        Dim Subsidio As Double
        Dim SubsidioTotal As Double
        Dim CREF As Double
        Dim CredTotal As Double
        Dim Nomina As Double
        Dim ProySSCre As Double
        Dim ProySS As Double
        Dim Impuesto As CLS_TABLAS_IMPUESTOS
        ' Nomina is the divisor for daily amounts and the multiplier when monthly figures are
        ' brought back to the period.
        Nomina = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
        ' Projects the period amount to a month. For example, PGR1 1500 over Nomina 15 is 100 a
        ' day, times 30.4166 gives 3041.66. If Nomina is zero, Double division does not throw,
        ' so ProySSCre is set to zero before the table lookups.
        ProySSCre = .Item("PGR1").Total / Nomina * Dias

        ' A nonzero capture of PGR1, checked in the order Cap1, Cap2, Cap3 and whether or not
        ' Capturado is set, is written back into PGR1's Total, and the projection is then
        ' recomputed from it.
        If .Item("PGR1").Cap1 <> 0 Then
          .Item("PGR1").Total = .Item("PGR1").Cap1
          ProySSCre = .Item("PGR1").Total / Nomina * Dias
        ElseIf .Item("PGR1").Cap2 <> 0 Then
          .Item("PGR1").Total = .Item("PGR1").Cap2
          ProySSCre = .Item("PGR1").Total / Nomina * Dias
        ElseIf .Item("PGR1").Cap3 <> 0 Then
          .Item("PGR1").Total = .Item("PGR1").Cap3
          ProySSCre = .Item("PGR1").Total / Nomina * Dias
        End If
        If Nomina = 0 Then ProySSCre = 0
        ' All three lookups use the same projected monthly amount, so every table bracket is
        ' chosen from that one figure.
        Dim iTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ProySSCre)
        Dim iTablaImpuestos114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ProySSCre)
        Dim iTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ProySSCre)
        LimiteInferior = iTablaImpuestos113.LimiteInferior
        CuotaFija = iTablaImpuestos113.CuotaFija
        Excedente = iTablaImpuestos113.Excedente
        PorcentajeExcedente = Excedente / 100

        ' Worked example: a projection of 3041.66 in a bracket with LimiteInferior 2000, Excedente
        ' 10 and CuotaFija 100 gives 1041.66 × 0.10 + 100 = 204.166 a month. For a 15-day Nomina,
        ' the next line turns that into about 100.69.
        ImpuestoMarginal = (ProySSCre - LimiteInferior) * PorcentajeExcedente + CuotaFija

        .Item("IMP1").Total = ImpuestoMarginal / Dias * Nomina
        ' The captured override for IMP1 applies only when Capturado is set, unlike PGR1 and CRED,
        ' which look at their captures regardless of the flag.
        If .Item("IMP1").Capturado Then
          If .Item("IMP1").Cap1 <> 0 Then
            .Item("IMP1").Total = .Item("IMP1").Cap1
          ElseIf .Item("IMP1").Cap2 <> 0 Then
            .Item("IMP1").Total = .Item("IMP1").Cap2
          ElseIf .Item("IMP1").Cap3 <> 0 Then
            .Item("IMP1").Total = .Item("IMP1").Cap3
          End If
        End If

        LimiteInferior = iTablaImpuestos114.LimiteInferior
        CuotaFija = iTablaImpuestos114.CuotaFija
        Excedente = iTablaImpuestos114.Excedente
        PorcentajeExcedente114 = Excedente / 100
        ' PorcentajeExcedente still holds the 113 rate here, so the subsidy base multiplies both
        ' rates, adds the 114 CuotaFija and is then scaled by gPARAMS02.FactorSubcidio.
        Subsidio = (((ProySSCre - LimiteInferior) * PorcentajeExcedente * PorcentajeExcedente114) + CuotaFija) * gPARAMS02.FactorSubcidio
        .Item("SUBS").Total = Subsidio / Dias * Nomina
        ' SUBN is the same base minus Subsidio, so it holds the share the factor does not cover.
        ' For example, a base of 400 with a factor of 0.8 gives Subsidio 320 and a SUBN base of
        ' 80, and both are then prorated to the period.
        .Item("SUBN").Total = (((ProySSCre - LimiteInferior) * PorcentajeExcedente * PorcentajeExcedente114) + CuotaFija - Subsidio) / Dias * Nomina

        ' The credit uses only the 115 table's CuotaFija, prorated to the period like the other
        ' figures, and a nonzero capture replaces it even when CRED is not flagged as Capturado.
        CREF = iTablaImpuestos115.CuotaFija
        .Item("CRED").Total = CREF / Dias * Nomina
        If .Item("CRED").Cap1 <> 0 Then
          .Item("CRED").Total = .Item("CRED").Cap1
        ElseIf .Item("CRED").Cap2 <> 0 Then
          .Item("CRED").Total = .Item("CRED").Cap2
        ElseIf .Item("CRED").Cap3 <> 0 Then
          .Item("CRED").Total = .Item("CRED").Cap3
        End If

        Dim Total As Double
        ' A positive net goes to 51 and clears 51A. A zero or negative net goes to 51A with its
        ' sign kept and clears 51. For example, IMP1 100, SUBS 30 and CRED 90 give 51A = -20 and
        ' 51 = 0.
        Total = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
        If Total > 0 Then
          .Item("51").Total = Total
          .Item("51A").Total = 0
        Else
          .Item("51").Total = 0
          .Item("51A").Total = Total
        End If

        ' These overrides run after the split, so a captured 51 or 51A can leave both concepts
        ' nonzero. 51 needs Capturado, while 51A only needs a nonzero capture.
        If .Item("51").Capturado Then
          If .Item("51").Cap1 <> 0 Then
            .Item("51").Total = .Item("51").Cap1
          ElseIf .Item("51").Cap2 <> 0 Then
            .Item("51").Total = .Item("51").Cap2
          ElseIf .Item("51").Cap3 <> 0 Then
            .Item("51").Total = .Item("51").Cap3
          End If
        End If

        If .Item("51A").Cap1 <> 0 Then
          .Item("51A").Total = .Item("51A").Cap1
        ElseIf .Item("51A").Cap2 <> 0 Then
          .Item("51A").Total = .Item("51A").Cap2
        ElseIf .Item("51A").Cap3 <> 0 Then
          .Item("51A").Total = .Item("51A").Cap3
        End If

      End With
    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_SA_ (" & mTemp.Clave.Trim() & "): " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Taxes the annual items 30, 21 and 29 whose Reglamento is 86. For each one, the monthly share
  ''' of its taxable amount is added to a 30-day salary base. The extra tax this share causes,
  ''' divided by the share, gives a rate, and that rate is applied to the item's full taxable
  ''' amount. The three results are summed into 51B.
  ''' </summary>
  Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                               )

    Dim mColConceptos As CLS_COLLECTION_CONCEPTOS
    Dim ISPT_EXENTO, ISPT_GRAV01, ISPT_GRAV02, ISPT_DIFERENCIA As Double
    Dim POR_GRAV01, POR_GRAV02, WORK01, WORK02, TPI As Double
    Dim DiasPeriodo As Integer
    Dim ISPT_01, ISPT_02, ISPT_29 As Double
    ' With As New in a multi-variable Dim, each of IMP1, IMP2 and IMP3 gets its own instance, so
    ' the base tax in IMP1 stays intact while the other two are recalculated.
    Dim IMP1, IMP2, IMP3 As New CLS_IMPUESTOS

    Try
      mColConceptos = mCONCEPTOS
      ISPT_02 = 0
      ISPT_01 = 0
      ISPT_29 = 0
      DiasPeriodo = 30
      ' The base always uses a fixed 30-day month of daily salary, whatever the actual length of
      ' the period.
      ISPT_EXENTO = mTRABAJADOR.SueldoDiario * DiasPeriodo
      IMP1.CalculoReglamento113SinSubsEmp_(ISPT_EXENTO)

      If mColConceptos.Item("30").Reglamento = 86 Then

        ' A captured 51B takes its Cap1 as-is and skips the calculation for item 30.
        If mColConceptos.Item("51B").Capturado Then
          ISPT_01 = mColConceptos.Item("51B").Cap1
        Else
          ISPT_GRAV01 = mColConceptos.Item("30").Total - mColConceptos.Item("EX30").Total
          ' Worked example: a Total of 10000 with EX30 2700 leaves 7300 taxable, and 7300 / 365 ×
          ' 30 = 600. If the tax on 9600 exceeds the tax on a 9000 base by 90, then TPI is 0.15
          ' and ISPT_01 is 7300 × 0.15 = 1095.
          POR_GRAV01 = ISPT_GRAV01 / 365 * DiasPeriodo
          WORK01 = ISPT_EXENTO + POR_GRAV01

          IMP2.CalculoReglamento113SinSubsEmp_(WORK01)

          ISPT_DIFERENCIA = IMP2.ISPT - IMP1.ISPT

          ' The check on a zero share keeps the rate division from running when the item has no
          ' taxable amount.
          If POR_GRAV01 <> 0 Then
            TPI = ISPT_DIFERENCIA / POR_GRAV01
            ISPT_01 = ISPT_GRAV01 * TPI
          Else
            ISPT_01 = 0
          End If
          ' Item 30's tax is dropped when either 890Z or 590Z is captured and either one has a
          ' nonzero Cap1. The two tests are combined separately, so a capture on one concept and a
          ' Cap1 on the other also qualify.
          If (mColConceptos.Item("890Z").Capturado Or mColConceptos.Item("590Z").Capturado) And (mColConceptos.Item("890Z").Cap1 <> 0 Or mColConceptos.Item("590Z").Cap1 <> 0) Then
            ISPT_01 = 0
          End If

        End If
      Else
        ISPT_01 = 0
      End If


      If mColConceptos.Item("21").Reglamento = 86 Then
        ISPT_GRAV02 = mColConceptos.Item("21").Total - mColConceptos.Item("EX21").Total
        POR_GRAV02 = ISPT_GRAV02 / 365 * DiasPeriodo
        WORK02 = ISPT_EXENTO + POR_GRAV02

        IMP3.CalculoReglamento113SinSubsEmp_(WORK02)

        ISPT_DIFERENCIA = IMP3.ISPT - IMP1.ISPT

        If POR_GRAV02 <> 0 Then
          TPI = ISPT_DIFERENCIA / POR_GRAV02
          ISPT_02 = ISPT_GRAV02 * TPI
        Else
          ISPT_02 = 0
        End If
      Else
        ISPT_02 = 0
      End If


      If mColConceptos.Item("29").Reglamento = 86 Then
        ' Unlike items 30 and 21, item 29 subtracts no exempt amount, so its whole Total is
        ' treated as taxable. IMP3 is reused here after item 21 and recalculated from the new
        ' base.
        ISPT_GRAV02 = mColConceptos.Item("29").Total
        POR_GRAV02 = ISPT_GRAV02 / 365 * DiasPeriodo
        WORK02 = ISPT_EXENTO + POR_GRAV02

        IMP3.CalculoReglamento113SinSubsEmp_(WORK02)

        ISPT_DIFERENCIA = IMP3.ISPT - IMP1.ISPT

        If POR_GRAV02 <> 0 Then
          TPI = ISPT_DIFERENCIA / POR_GRAV02
          ISPT_29 = ISPT_GRAV02 * TPI
        Else
          ISPT_29 = 0
        End If
      Else
        ISPT_29 = 0
      End If


      If mColConceptos.Item("51B").Capturado Then
        mColConceptos.Item("51B").Total = mColConceptos.Item("51B").Cap1
      Else
        'Ajuste de ISPT x del reglamento '
        mColConceptos.Item("51B").Total = ISPT_01 + ISPT_02 + ISPT_29
        ' A negative sum of the three item taxes is clamped to zero, so 51B never goes below zero
        ' unless it is captured.
        If mColConceptos.Item("51B").Total < 0 Then
          mColConceptos.Item("51B").Total = 0
        End If
      End If

      'MARZO 1: --------------------------------------------------------
      If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
        ' For periods that are IsEspecial but not IsEspecial2, the ordinary tax concepts are
        ' zeroed, leaving only 51B. This affects those totals only when it runs after they have
        ' been written.
        mColConceptos.Item("51A").Total = 0
        mColConceptos.Item("51").Total = 0
        mColConceptos.Item("IMP1").Total = 0
        mColConceptos.Item("CRED").Total = 0
      End If

    Catch ex As Exception
      MessageBox.Show("CLS_CRYSTAL_SFO.d__REGLAMENTO_86_ : " & ex.Message)
    End Try

  End Function


  ''' <summary>
  ''' 51C comes either from the first nonzero capture, falling back to zero, or from PGR3 multiplied
  ''' by the effective tax rate on one calendar month of salary.
  ''' </summary>
  Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                )
    Dim PorcentajeISPTReporte As Double = 0
    Dim dimMenu As Integer
    Dim SueldoMensual As Double
    Dim ISPT_EXENTO As Double
    Dim DiasMes As Integer
    Dim IMP1 As New CLS_IMPUESTOS

    Try

      If mCONCEPTOS.Item("51C").Capturado Then
        If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
          mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
        ElseIf mCONCEPTOS.Item("51C").Cap2 <> 0 Then
          mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap2
        ElseIf mCONCEPTOS.Item("51C").Cap3 <> 0 Then
          mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap3
        Else
          mCONCEPTOS.Item("51C").Total = 0
        End If
      Else
        ' The month length comes from the calendar month of the period's FechaInicial, so a period
        ' starting in a 28-day month uses 28.
        DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
        SueldoMensual = mTRABAJADOR.SueldoDiario * DiasMes


        IMP1.CalculoReglamento113SinSubsEmp_(SueldoMensual)
        ' This is the effective rate on one month of salary. For example, 300 a day over 31 days
        ' is 9300; a tax of 930 gives 0.10. A zero daily salary leaves the rate at zero.
        If SueldoMensual <> 0 Then PorcentajeISPTReporte = (IMP1.ISPT / SueldoMensual)
        ISPT_EXENTO = mCONCEPTOS.Item("PGR3").Total * PorcentajeISPTReporte

        ' A negative result is moved to concept 800 as a positive amount and 51C is set to zero. A
        ' result of zero or more goes to 51C, and 800 is left as it was.
        If ISPT_EXENTO < 0 Then
          mCONCEPTOS.Item("800").Total = ISPT_EXENTO * -1
          mCONCEPTOS.Item("51C").Total = 0
        Else
          mCONCEPTOS.Item("51C").Total = ISPT_EXENTO
        End If

      End If

    Catch ex As Exception
      MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Only Cap1 is translated. Cap1 of -500 makes 890Z 500, and Cap1 of 500 makes 590Z 500. Cap2 and
  ''' Cap3 are then discarded.
  ''' </summary>
  Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                 )

    Try
      'Si está capturado el concepto 51D se traduce a los conceptos 890Z o 590Z '

      If mCONCEPTOS.Item("51D").Capturado Then

        If mCONCEPTOS.Item("51D").Cap1 <> 0 Then
          If mCONCEPTOS.Item("51D").Cap1 < 0 Then
            mCONCEPTOS("890Z").Total = mCONCEPTOS("51D").Cap1 * -1
          ElseIf mCONCEPTOS("51D").Cap1 > 0 Then
            mCONCEPTOS("590Z").Total = mCONCEPTOS("51D").Cap1
          End If
        End If
        ' 51D is cleared and unflagged after the translation, so a later pass will not translate
        ' it again and 51D adds nothing to the period itself.
        mCONCEPTOS.Item("51D").Cap1 = 0
        mCONCEPTOS.Item("51D").Cap2 = 0
        mCONCEPTOS.Item("51D").Cap3 = 0
        mCONCEPTOS.Item("51D").Total = 0
        mCONCEPTOS.Item("51D").Exento = 0
        mCONCEPTOS.Item("51D").Capturado = False
      End If

    Catch ex As Exception
      MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' The first nonzero of Cap1, Cap2 and Cap3 replaces 51B's Total whether or not Capturado is set.
  ''' When all three are zero, the existing Total is kept rather than reset.
  ''' </summary>
  Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                  )

    Try
      With mCONCEPTOS
        If .Item("51B").Cap1 <> 0 Then
          .Item("51B").Total = .Item("51B").Cap1
        ElseIf .Item("51B").Cap2 <> 0 Then
          .Item("51B").Total = .Item("51B").Cap2
        ElseIf .Item("51B").Cap3 <> 0 Then
          .Item("51B").Total = .Item("51B").Cap3
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' A captured 51C takes Cap1, or zero. Otherwise the amount is drawn from every balance record
  ''' for 51C, and nothing happens when mSALDOS is Nothing.
  ''' </summary>
  Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     )
    Dim mSaldo As CLS_SALDOS
    Dim Saldo As Double
    Try
      If mCONCEPTOS.Item("51C").Capturado Then
        If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
          mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
        Else
          mCONCEPTOS.Item("51C").Total = 0
        End If
      Else
        If Not mSALDOS Is Nothing Then
          For Each mSaldo In mSALDOS
            If mSaldo.ClaveConcepto = "51C" Then
              ' If the balance left after the discount is positive, the discount is charged and
              ' the rest stays as Saldo. Otherwise the whole remaining balance is charged and
              ' Saldo becomes zero. For example, 1000 and 300 charge 300 and leave 700, while 200
              ' and 300 charge 200 and leave 0.
              Saldo = mSaldo.Saldo - mSaldo.Descuento
              ' The += adds onto whatever 51C already holds, so several matching records
              ' accumulate, while Saldo ends up holding only the last record's remainder.
              mCONCEPTOS.Item("51C").Total += IIf(Saldo > 0, mSaldo.Descuento, mSaldo.Saldo)
              mCONCEPTOS.Item("51C").Saldo = IIf(Saldo > 0, Saldo, 0)
            End If
          Next
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Applies the same Cap1, Cap2, Cap3 override to 51E as d_51B_AJUSTE_ISPT_ does to 51B. No other
  ''' parameter is read.
  ''' </summary>
  Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                 )

    Try
      With mCONCEPTOS

        'Ajuste al Subsidio para el empleo '
        If .Item("51E").Cap1 <> 0 Then
          .Item("51E").Total = .Item("51E").Cap1
        ElseIf .Item("51E").Cap2 <> 0 Then
          .Item("51E").Total = .Item("51E").Cap2
        ElseIf .Item("51E").Cap3 <> 0 Then
          .Item("51E").Total = .Item("51E").Cap3
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
    End Try

  End Function


  ''' <summary>
  ''' A captured 51B takes Cap1 even when it is zero. Exento and Gravado are zeroed in every case,
  ''' so 51B never carries an exempt or taxable split.
  ''' </summary>
  Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                 )

    Try
      With mCONCEPTOS
        If .Item("51B").Capturado Then
          .Item("51B").Total = .Item("51B").Cap1
        End If

        .Item("51B").Exento = 0
        .Item("51B").Gravado = 0

      End With
    Catch ex As Exception
      MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' The same pattern applied to 51C: a captured Cap1 becomes the Total, and the exempt and taxable
  ''' parts are always cleared.
  ''' </summary>
  Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                )

    Try
      With mCONCEPTOS
        If .Item("51C").Capturado Then
          .Item("51C").Total = .Item("51C").Cap1
        End If

        .Item("51C").Exento = 0
        .Item("51C").Gravado = 0

      End With
    Catch ex As Exception
      MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' For 51D, only Cap1 is honored when captured, and Exento and Gravado are always reset to zero.
  ''' </summary>
  Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                 )

    Try
      With mCONCEPTOS
        If .Item("51D").Capturado Then
          .Item("51D").Total = .Item("51D").Cap1
        End If

        .Item("51D").Exento = 0
        .Item("51D").Gravado = 0

      End With
    Catch ex As Exception
      MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Same treatment for 51E: a captured Cap1 becomes the Total, and the split fields are zeroed on
  ''' every call.
  ''' </summary>
  Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                             )

    Try
      With mCONCEPTOS
        'Ajuste al Subsidio para el empleo '
        If .Item("51E").Capturado Then
          .Item("51E").Total = .Item("51E").Cap1
        End If

        .Item("51E").Exento = 0
        .Item("51E").Gravado = 0

      End With
    Catch ex As Exception
      MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' 51G is always 10 percent of 01A's Total, with no captured override, so 20000 gives 2000.
  ''' </summary>
  Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                 )
    Dim TASA_ISR_HOMOLOGADO As Double
    Try
      With mCONCEPTOS
        TASA_ISR_HOMOLOGADO = .Item("01A").Total * 0.1
        .Item("51G").Total = TASA_ISR_HOMOLOGADO
      End With
    Catch ex As Exception
      MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' A captured 51H takes Cap1, and its exempt and taxable parts are always zeroed.
  ''' </summary>
  Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                          )
    Try
      With mCONCEPTOS
        If .Item("51H").Capturado Then
          .Item("51H").Total = .Item("51H").Cap1
        End If
        .Item("51H").Exento = 0
        .Item("51H").Gravado = 0
      End With
    Catch ex As Exception
      MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' For 51I, a captured Cap1 replaces the Total, and Exento and Gravado are cleared on every call.
  ''' </summary>
  Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                        )
    Try
      With mCONCEPTOS
        If .Item("51I").Capturado Then
          .Item("51I").Total = .Item("51I").Cap1
        End If
        .Item("51I").Exento = 0
        .Item("51I").Gravado = 0
      End With
    Catch ex As Exception
      MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
    End Try
  End Function

  Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                 )
    Try
      With mCONCEPTOS
        If .Item("51J").Capturado Then
          .Item("51J").Total = .Item("51J").Cap1
        Else
          ' Without a capture, 51J is 16 percent of 01A stored as a negative, so 20000 gives
          ' -3200.
          .Item("51J").Total = .Item("01A").Total * 0.16 * -1
        End If
        .Item("51J").Exento = 0
        .Item("51J").Gravado = 0
      End With
    Catch ex As Exception
      MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
    End Try
  End Function

  Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                               )
    Try
      With mCONCEPTOS
        If .Item("51F").Capturado Then
          .Item("51F").Total = .Item("51F").Cap1
        Else
          ' 51F is two thirds of 51J with the sign flipped, so -3200 gives 2133.33. It reads
          ' whatever 51J holds at the time of the call, so d_51J_IVA_CAUSADO_HONORARIOS_ has to
          ' run first for a current value.
          .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
        End If
        .Item("51F").Exento = 0
        .Item("51F").Gravado = 0
      End With
    Catch ex As Exception
      MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
    End Try
  End Function

End Class
