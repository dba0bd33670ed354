' Computes one worker's payroll deductions for a period by reading and rewriting entries of a
' concept collection keyed by short codes, with a second collection holding month-to-date
' accumulated values (AcumuladoMensual). Each function takes the worker, the period and these
' collections and changes Total, and sometimes Exento, Gravado or Saldo, on the shared concept
' entries in place. Callers read the results back from the collection, because the functions
' return no value. A concept flagged Capturado usually has its Cap1 override the computed figure,
' and that override is applied after the computation. Some steps read totals that other steps
' wrote, such as 54 copying 42, so the order of calls matters. Every function catches its own
' exceptions and reports them in a message box instead of rethrowing them.
Partial Public Class CLS_CRYSTAL_TORTANOR_523
  Implements I_FORMULARIO

  ''' <summary>
  ''' 51  ISR
  ''' </summary>
  ''' <param name="mTRABAJADOR"></param>
  ''' <param name="mPERIODO"></param>
  ''' <param name="mCONCEPTOS"></param>
  ''' <param name="mANUALES"></param>
  Public Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
    ' Declared outside the Try so that the Catch block can put the worker's Clave in the error
    ' message.
    Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
    Try
      vTRABAJADOR = mTRABAJADOR
      Dim vCONCEPTOS = mCONCEPTOS
      Dim vPERIODO = mPERIODO
      Dim vANUALES = mANUALES
      Dim vLimiteSuperior, vLimiteInferior, vCuotaFija, vExcedente, vMargenAporta, vSubsidio, vISR As Double
      Dim vBaseGravadaISSPT, vBaseGravada, vDiasBase, Campo, ImpuestoSegunTabla As Double
      Dim vTablaImpuestos, DudosoCobro, TablaISNPT, TablasReduccion As CLS_TABLAS_IMPUESTOS
      Dim vReglamento113 As CLS_IMPUESTOS
      Dim NContar As Integer

      ' Global projection day count that turns a partial-period amount into a month-equivalent
      ' base and turns the resulting tax back into a per-period amount.
      Dim mDiasProyecta As Double = gPARAMS02.DiasProyecta

      vBaseGravada = vCONCEPTOS("DVIG").Total + vCONCEPTOS("SEPD").Total + vCONCEPTOS("DPEND").Total + vCONCEPTOS("DVAC").Total +
                     vCONCEPTOS("DIASC").Total
      vBaseGravada = vBaseGravada - vCONCEPTOS("DAUS").Total

      vDiasBase = vANUALES("DVIG").AcumuladoMensual + vANUALES("SEPD").AcumuladoMensual + vANUALES("DPEND").AcumuladoMensual + vANUALES("DVAC").AcumuladoMensual +
                     vANUALES("DIASC").AcumuladoMensual

      vDiasBase = vDiasBase - vANUALES("DAUS").AcumuladoMensual

      ' Tax is calculated only when the current period has positive PGR1 plus PSGR. Otherwise the
      ' Else branch clears IMP1, SUBS and CRED.
      If vCONCEPTOS("PGR1").Total + vCONCEPTOS("PSGR").Total > 0 Then
        If vPERIODO.IsMesFin Then
          vBaseGravadaISSPT = IIf(vBaseGravada > 0, vANUALES("PGR1").AcumuladoMensual + vCONCEPTOS("PGR1").Total + vANUALES("PSGR").AcumuladoMensual + vCONCEPTOS("PSGR").Total, 0)
        Else
          ' Mid-month, the month-to-date income is divided by this period's days and multiplied by
          ' mDiasProyecta. For example, 4500 earned over 15 days with mDiasProyecta 30.4 gives
          ' 4500 / 15 * 30.4 = 9120.
          vBaseGravadaISSPT = IIf(vBaseGravada > 0, (vANUALES("PGR1").AcumuladoMensual + vCONCEPTOS("PGR1").Total + vANUALES("PSGR").AcumuladoMensual + vCONCEPTOS("PSGR").Total) / vBaseGravada * mDiasProyecta, 0)
        End If

        ' A captured PGR1 replaces both the concept total and the tax base, which discards the
        ' projected base computed above.
        If vCONCEPTOS("PGR1").Capturado Then
          vCONCEPTOS("PGR1").Total = vCONCEPTOS("PGR1").Cap1
          vBaseGravadaISSPT = vCONCEPTOS("PGR1").Total
        End If
        vTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vBaseGravadaISSPT)
        DudosoCobro = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vBaseGravadaISSPT)
        TablasReduccion = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vBaseGravadaISSPT)

        vLimiteInferior = vTablaImpuestos.LimiteInferior
        vCuotaFija = vTablaImpuestos.CuotaFija
        ' Excedente is stored as a percentage, so a value of 20 becomes a rate of 0.2.
        vExcedente = vTablaImpuestos.Excedente / 100

        ' Applies the marginal rate to the part of the base above the bracket floor and adds the
        ' fixed fee. For example, base 9120, floor 8000, rate 0.2 and fee 500 give 1120 * 0.2 +
        ' 500 = 724.
        ImpuestoSegunTabla = (vBaseGravadaISSPT - vLimiteInferior) * vExcedente + vCuotaFija

        ' At month end, the IMP1 already withheld this month is subtracted, so this period carries
        ' only the remainder, which can be negative. Mid-month, the projected tax is scaled back
        ' to this period's days: 724 / 30.4 * 15 ≈ 357.
        If vPERIODO.IsMesFin Then
          ImpuestoSegunTabla = ImpuestoSegunTabla - vANUALES("IMP1").AcumuladoMensual
        Else
          ImpuestoSegunTabla = ImpuestoSegunTabla / mDiasProyecta * vBaseGravada
        End If

        vCONCEPTOS("IMP1").Total = ImpuestoSegunTabla
        If vCONCEPTOS("IMP1").Capturado Then
          vCONCEPTOS("IMP1").Total = vCONCEPTOS("IMP1").Cap1
        End If

        ' SUBS is cleared. The reduction is taken instead from the CuotaFija of the table-115
        ' bracket and written to CRED.
        vCONCEPTOS("SUBS").Total = 0 'Se cancela subsidio
        ImpuestoSegunTabla = TablasReduccion.CuotaFija
        If vPERIODO.IsMesFin Then
          ImpuestoSegunTabla = ImpuestoSegunTabla - vANUALES("CRED").AcumuladoMensual
          ' At month end, the remaining CRED is prorated by this period's days over the period's
          ' Dias. For example, 400 remaining with 15 of 15 days stays 400.
          ImpuestoSegunTabla = ImpuestoSegunTabla / vPERIODO.Dias * vBaseGravada
        Else
          ImpuestoSegunTabla = ImpuestoSegunTabla / mDiasProyecta * vBaseGravada
        End If


        vCONCEPTOS("CRED").Total = ImpuestoSegunTabla
        If vCONCEPTOS("CRED").Capturado Then
          vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Cap1
        End If
      Else    'NO  DEBE TENER ISR SI NO HAY PERCEPCIONES GRAVADAS
        vCONCEPTOS("IMP1").Total = 0
        vCONCEPTOS("SUBS").Total = 0
        vCONCEPTOS("CRED").Total = 0
      End If

      ' The net of tax minus credit goes to 51 when positive, or to 51A as a negative amount. When
      ' the net is exactly zero, neither concept is written, and both keep the values they already
      ' held.
      vISR = vCONCEPTOS("IMP1").Total - vCONCEPTOS("CRED").Total
      If vISR > 0 Then
        vCONCEPTOS("51").Total = vISR
        vCONCEPTOS("51A").Total = 0
      ElseIf vISR < 0 Then
        vCONCEPTOS("51").Total = 0
        vCONCEPTOS("51A").Total = vISR
      End If
      '----------------------------203
      If vPERIODO.IsMesFin And vCONCEPTOS("PERC").Total > 0 Then
        Dim vDiasMes As Integer = Date.DaysInMonth(DateAndTime.Year(vPERIODO.FechaInicial), DateAndTime.Month(vPERIODO.FechaInicial))
        Dim vDiasASubsidiar As Double = 0
        vDiasASubsidiar += vCONCEPTOS("DVIG").Total + vCONCEPTOS("SEPD").Total + vCONCEPTOS("DPEND").Total + vCONCEPTOS("DVAC").Total
        vDiasASubsidiar = vDiasASubsidiar - (vCONCEPTOS("DAUS").Total + IIf(vCONCEPTOS("DINCAP").Total < 0,
          vCONCEPTOS("DINCAP").Total * -1,
          vCONCEPTOS("DINCAP").Total))

        vDiasASubsidiar += vANUALES("DVIG").AcumuladoMensual + vANUALES("SEPD").AcumuladoMensual + vANUALES("DPEND").AcumuladoMensual + vANUALES("DVAC").AcumuladoMensual
        vDiasASubsidiar = vDiasASubsidiar - (vANUALES("DAUS").AcumuladoMensual + IIf(vANUALES("DINCAP").AcumuladoMensual < 0,
           vANUALES("DINCAP").AcumuladoMensual * -1,
           vANUALES("DINCAP").AcumuladoMensual))

        ' The worker's Aplica_Dev_ISR flag decides the outcome. If set, the negative tax is turned
        ' into a positive refund in 800, and 51A becomes minus CRED prorated by day count. For
        ' example, CRED 400 over a 30-day month with 15 subsidized days gives 51A = -200.
        If vTRABAJADOR.Aplica_Dev_ISR And vCONCEPTOS("IMP1").Total < 0 Then
          vCONCEPTOS("800").Total = vCONCEPTOS("IMP1").Total * -1
          vCONCEPTOS("51").Total = 0
          vCONCEPTOS("51A").Total = (vCONCEPTOS("CRED").Total / vDiasMes * vDiasASubsidiar) * -1
          If vCONCEPTOS("PERC").Total <= 0 Then
            vCONCEPTOS("IMP1").Total = 0
            vCONCEPTOS("CRED").Total = 0
            vCONCEPTOS("800").Total = 0
          End If
        ElseIf vTRABAJADOR.Aplica_Dev_ISR = False And vCONCEPTOS("IMP1").Total < 0 Then
          vCONCEPTOS("IMP1").Total = 0
          vCONCEPTOS("CRED").Total = 0
          vCONCEPTOS("51").Total = 0
          vCONCEPTOS("51A").Total = 0
        End If

      End If

      ' Captured values override everything computed above. Because 51A is checked second, 51A
      ' wins and 51 is zeroed when both concepts are captured.
      If vCONCEPTOS("51").Capturado Then
        vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap1
        vCONCEPTOS("51A").Total = 0
      End If

      If vCONCEPTOS("51A").Capturado Then
        vCONCEPTOS("51").Total = 0
        vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap1
      End If

    Catch ex As Exception
      MessageBox.Show("d_51_ISR_ (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try

  End Function
  ''' <summary>
  ''' FUNCION PARA CALCULO DE ISPT CON PROYECCION DE DIAS A PAGAR
  ''' </summary>
  ''' <param name="mTRABAJADOR"></param>
  ''' <param name="mPERIODO"></param>
  ''' <param name="mCONCEPTOS"></param>
  ''' <param name="mANUALES"></param>
  ''' <remarks></remarks>
  Public Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
    ' Declared outside the Try so that the Catch block can report the worker's Clave.
    Dim vTRABAJADOR As CLS_TRABAJADORc = Nothing
    Try

      vTRABAJADOR = mTRABAJADOR
      Dim vCONCEPTOS = mCONCEPTOS
      Dim vPERIODO = mPERIODO
      Dim vANUALES = mANUALES

      Dim vLimiteSuperior, vLimiteInferior, vCuotaFija, vExcedente, vMargenAporta, vSubsidio, vISR As Double
      Dim ImpuestoSegunTabla, vSueldoMensual, vISRMensual As Double
      Dim vTablaImpuestos, DudosoCobro, TablaISNPT, TablasReduccion As CLS_TABLAS_IMPUESTOS
      Dim vReglamento113 As CLS_IMPUESTOS

      Dim Proyeta As Integer = vPERIODO.SecuenciasMes - vPERIODO.SecuenciaActual + 1

      If Proyeta <= 0 Then
        Proyeta = 1
      End If

      '-- Si se captura 
      If vCONCEPTOS("PGR1").Capturado Then
        vCONCEPTOS("PGR1").Total = vCONCEPTOS("PGR1").Cap1
        vSueldoMensual = vCONCEPTOS("PGR1").Total
      Else
        ' Projects the monthly income as the current PGR1 repeated for every remaining sequence
        ' plus what was already paid this month. For example, 5000 * 2 + 0 = 10000. A captured
        ' PGR1 is used directly as the monthly figure.
        vSueldoMensual = (vCONCEPTOS("PGR1").Total * Proyeta) + vANUALES("PGR1").AcumuladoMensual
      End If

      If vCONCEPTOS("PGR1").Total > 0 Then

        vTablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(vSueldoMensual)
        DudosoCobro = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(vSueldoMensual)
        TablasReduccion = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(vSueldoMensual)

        If vCONCEPTOS("IMP1").Capturado Then
          vCONCEPTOS("IMP1").Total = vCONCEPTOS("IMP1").Cap1
        Else
          vLimiteInferior = vTablaImpuestos.LimiteInferior
          vCuotaFija = vTablaImpuestos.CuotaFija
          vExcedente = vTablaImpuestos.Excedente / 100

          ImpuestoSegunTabla = (vSueldoMensual - vLimiteInferior) * vExcedente + vCuotaFija

          ' Subtracts the IMP1 already withheld this month, leaving the tax still owed for the
          ' rest of the month.
          vCONCEPTOS("IMP1").Total = ImpuestoSegunTabla - vANUALES("IMP1").AcumuladoMensual
        End If

        '------------Reducciones
        If vCONCEPTOS("CRED").Capturado Then
          vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Cap1
        Else
          ImpuestoSegunTabla = TablasReduccion.CuotaFija
          ' The monthly reduction is the CuotaFija of the table-115 bracket, minus the CRED
          ' already applied this month.
          vCONCEPTOS("CRED").Total = ImpuestoSegunTabla - vANUALES("CRED").AcumuladoMensual
        End If
        ' Spreads the remaining monthly amounts evenly over the remaining sequences. For example,
        ' 1000 still owed with Proyeta 2 gives 500 this period. Captured IMP1 and CRED are spread
        ' in the same way.
        vCONCEPTOS("IMP1").Total = vCONCEPTOS("IMP1").Total / Proyeta
        vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Total / Proyeta
      Else    'NO  DEBE TENER ISR SI NO HAY PERCEPCIONES GRAVADAS
        vCONCEPTOS("IMP1").Total = 0
        vCONCEPTOS("CRED").Total = 0
        vCONCEPTOS("SUBS").Total = 0
      End If

      ' Splits the net exactly as d_51_ISPT_ does: positive into 51, negative into 51A, and zero
      ' leaves both unchanged.
      vISRMensual = (vCONCEPTOS("IMP1").Total - vCONCEPTOS("CRED").Total)
      If vISRMensual > 0 Then
        vCONCEPTOS("51").Total = vISRMensual
        vCONCEPTOS("51A").Total = 0
      ElseIf vISRMensual < 0 Then
        vCONCEPTOS("51").Total = 0
        vCONCEPTOS("51A").Total = vISRMensual
      End If

      If vCONCEPTOS("51").Capturado Then
        vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap1
        vCONCEPTOS("51A").Total = 0
      End If

      ' Checked after 51, so a captured 51A takes precedence and zeroes 51.
      If vCONCEPTOS("51A").Capturado Then
        vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap1
        vCONCEPTOS("51").Total = 0
      End If

    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_Proyecta (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
    End Try

  End Function
  ''' <summary>
  ''' 51  ISR
  ''' </summary>
  ''' <param name="mTRABAJADOR"></param>
  ''' <param name="mPERIODO"></param>
  ''' <param name="mCONCEPTOS"></param>
  ''' <param name="mANUALES"></param>
  Public Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, Operacion As String)
    Try
      ' All work is delegated to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, and Operacion is
      ' passed through unchanged. This error message does not include the worker's Clave.
      MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
    End Try
  End Function


  Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try
      ' Delegates to MOD_FUNCIONES.CalculaISRNominaSegunTabla, which receives no accumulated
      ' collection.
      MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    Catch ex As Exception
      MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' 51C  ISR INDEMNIZACION POR RETIRO
  ''' </summary>
  ''' <param name="mTRABAJADOR"></param>
  ''' <param name="mPERIODO"></param>
  ''' <param name="mCONCEPTOS"></param>
  ''' <param name="mANUALES"></param>
  Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim VTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      ' Only a captured value is applied. Otherwise the existing Total of 51C is left as it is,
      ' while Exento and Gravado are always reset to zero.
      If VCONCEPTOS.Item("51C").Capturado Then
        VCONCEPTOS.Item("51C").Total = VCONCEPTOS.Item("51C").Cap1
      End If
      VCONCEPTOS.Item("51C").Exento = 0
      VCONCEPTOS.Item("51C").Gravado = 0
    Catch ex As Exception
      MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' 51D ISR AJUSTE
  ''' </summary>
  ''' <param name="mTRABAJADOR"></param>
  ''' <param name="mPERIODO"></param>
  ''' <param name="mCONCEPTOS"></param>
  ''' <param name="mANUALES"></param>
  Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim VTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      ' Same pattern as 51C: a captured Cap1 becomes Total, and the exempt and taxed portions are
      ' always cleared.
      If VCONCEPTOS.Item("51D").Capturado Then
        VCONCEPTOS.Item("51D").Total = VCONCEPTOS.Item("51D").Cap1
      End If
      VCONCEPTOS.Item("51D").Exento = 0
      VCONCEPTOS.Item("51D").Gravado = 0

    Catch ex As Exception
      MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
    End Try
  End Function
  Public Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim ValorPP30, ValorPPM30, PorcenISR30, ISR30 As Double
      Dim ValorPP21, ValorPPM21, PorcenISR21, ISR21 As Double
      Dim ValorPP29, ValorPPM29, PorcenISR29, ISR29 As Double
      Dim DiasAguinaldo As Integer
      Dim Sueldo1, IngresoAcumulable, IngresoMensual, NuevoSueldo, ImpuestoSoloSueldo, ImpuestoMasIngreso As Double
      ' Three calculators are kept so that the salary-only tax (Reglamento113) stays available for
      ' comparison. Reglamento113Nuevo is reused for concepts 21 and 29, and each use recalculates
      ' it before ISPT is read.
      Dim Reglamento113 As CLS_IMPUESTOS = New CLS_IMPUESTOS
      Dim Reglamento113TPGR As CLS_IMPUESTOS = New CLS_IMPUESTOS
      Dim Reglamento113Nuevo As CLS_IMPUESTOS = New CLS_IMPUESTOS
      VCONCEPTOS = mCONCEPTOS
      '-----------------------------
      '-- Cálculo de PTU (30)
      '-----------------------------
      '----------------------------
      '-- Cálculo de Aguinaldo 21
      '----------------------------
      DiasAguinaldo = 30

      Sueldo1 = mTRABAJADOR.SueldoDiario * DiasAguinaldo
      ' Computes the baseline tax on salary alone once. Each of the three incomes compares its tax
      ' with this figure.
      Reglamento113.CalculoReglamento113SinSubsEmp_(Sueldo1)

      ' Concept 30 is handled only when its Reglamento field equals 86. A captured 51B skips the
      ' calculation, and its Cap1 becomes ValorPP30.
      If VCONCEPTOS("30").Reglamento = 86 Then
        If VCONCEPTOS("51B").Capturado Then
          ValorPP30 = VCONCEPTOS("51B").Cap1
        Else
          ' The taxable amount is the total of 30 minus its exempt part EX30. For example, with
          ' SueldoDiario 300, Sueldo1 is 9000, and an income of 36500 gives a 30-day share of
          ' 3000.
          IngresoMensual = VCONCEPTOS("30").Total - VCONCEPTOS("EX30").Total
          IngresoAcumulable = IngresoMensual / 365 * DiasAguinaldo
          NuevoSueldo = Sueldo1 + IngresoAcumulable
          Reglamento113TPGR.CalculoReglamento113SinSubsEmp_(NuevoSueldo)
          ImpuestoMasIngreso = Reglamento113TPGR.ISPT
          ImpuestoSoloSueldo = Reglamento113.ISPT
          ' The effective rate is the extra tax caused by the prorated income divided by that
          ' income. If ISPT(12000) - ISPT(9000) = 600, the rate is 0.2, and 36500 * 0.2 = 7300 is
          ' withheld.
          ISR30 = ImpuestoMasIngreso - ImpuestoSoloSueldo
          ' Guards against dividing by zero when the taxable income is zero.
          If IngresoAcumulable <> 0 Then
            PorcenISR30 = ISR30 / IngresoAcumulable
            ValorPP30 = IngresoMensual * PorcenISR30
          Else
            ValorPP30 = 0
          End If

          ' ValorPP30 is set to zero when 890Z or 590Z is captured and either one has a nonzero
          ' Cap1.
          If (VCONCEPTOS("890Z").Capturado Or VCONCEPTOS("590Z").Capturado) Then
            If VCONCEPTOS("890Z").Cap1 <> 0 Or VCONCEPTOS("590Z").Cap1 <> 0 Then
              ValorPP30 = 0
            End If
          End If

        End If
      Else
        ValorPP30 = 0
      End If
      '---------------------
      '-- Cálculo de (21)
      '---------------------
      If VCONCEPTOS("21").Reglamento = 86 Then
        ' Concept 21 uses the same rate method, with EX21 subtracted as its exempt part.
        IngresoMensual = VCONCEPTOS("21").Total - VCONCEPTOS("EX21").Total
        IngresoAcumulable = IngresoMensual / 365 * DiasAguinaldo
        NuevoSueldo = Sueldo1 + IngresoAcumulable
        Reglamento113Nuevo.CalculoReglamento113SinSubsEmp_(NuevoSueldo)
        ImpuestoMasIngreso = Reglamento113Nuevo.ISPT
        ImpuestoSoloSueldo = Reglamento113.ISPT
        ISR21 = ImpuestoMasIngreso - ImpuestoSoloSueldo
        If IngresoAcumulable <> 0 Then
          PorcenISR21 = ISR21 / IngresoAcumulable
          ValorPP21 = IngresoMensual * PorcenISR21
        Else
          ValorPP21 = 0
        End If
      Else
        ValorPP21 = 0
      End If
      '---------------------
      '-- Cálculo de (29)
      '---------------------
      If VCONCEPTOS("29").Reglamento = 86 Then
        ' Concept 29 uses the full total with no exempt part subtracted.
        IngresoMensual = VCONCEPTOS("29").Total
        IngresoAcumulable = IngresoMensual / 365 * DiasAguinaldo
        NuevoSueldo = Sueldo1 + IngresoAcumulable
        Reglamento113Nuevo.CalculoReglamento113SinSubsEmp_(NuevoSueldo)
        ImpuestoMasIngreso = Reglamento113Nuevo.ISPT
        ImpuestoSoloSueldo = Reglamento113.ISPT
        ISR29 = ImpuestoMasIngreso - ImpuestoSoloSueldo
        If IngresoAcumulable <> 0 Then
          PorcenISR29 = ISR29 / IngresoAcumulable
          ValorPP29 = IngresoMensual * PorcenISR29
        Else
          ValorPP29 = 0
        End If
      Else
        ValorPP29 = 0
      End If
      '----------------
      '-- ISR TOTAL
      '----------------
      If VCONCEPTOS("51B").Capturado Then
        VCONCEPTOS("51B").Total = VCONCEPTOS("51B").Cap1
      Else
        VCONCEPTOS("51B").Total = ValorPP30 + ValorPP21 + ValorPP29
        If VCONCEPTOS("51B").Total < 0 Then
          VCONCEPTOS("51B").Total = 0
        End If
      End If
      ' In periods marked IsEspecial but not IsEspecial2, the regular tax concepts 51, 51A, IMP1
      ' and CRED are cleared, and 51B is left in place.
      If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
        VCONCEPTOS("51A").Total = 0
        VCONCEPTOS("51").Total = 0
        VCONCEPTOS("IMP1").Total = 0
        VCONCEPTOS("CRED").Total = 0
      End If
    Catch ex As Exception
      MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' 51D AJUSTE ANUAL ISPT
  ''' </summary>
  ''' <param name="mTRABAJADOR"></param>
  ''' <param name="mPERIODO"></param>
  ''' <param name="mCONCEPTOS"></param>
  ''' <param name="mANUALES"></param>
  ''' <param name="mSALDOS"></param>
  ''' <param name="mTIEMPoEXTRA"></param>
  ''' <remarks></remarks>
  Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try

      Dim vCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("51D")

      ' A captured 51D is moved into a different concept according to its sign. A negative Cap1
      ' becomes a positive 890Z, and a positive Cap1 goes to 590Z. A Cap1 of zero moves nothing.
      If vCONCEPTO.Capturado Then
        If vCONCEPTO.Cap1 <> 0 Then
          '---Se captura Sub-cuenta para registro temporal del ISR del ajuste anual mayor a cero
          '---Pasa la cantidad a Credito al Salario
          If vCONCEPTO.Cap1 < 0 Then
            mCONCEPTOS("890Z").Total = vCONCEPTO.Cap1 * (-1)
          ElseIf vCONCEPTO.Cap1 > 0 Then
            '---Se captura Sub-cuenta para registro temporal del ISR del ajuste anual menor a cero
            '---Pasa la cantidad a cargos al salario con signo positivo
            mCONCEPTOS("590Z").Total = vCONCEPTO.Cap1
          End If
        End If

        ' Resets 51D completely and clears Capturado. A second run therefore finds nothing
        ' captured, and 51D itself posts nothing.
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
  ''' 52  3% IMSS
  ''' </summary>
  ''' <param name="mTRABAJADOR"></param>
  ''' <param name="mPERIODO"></param>
  ''' <param name="mCONCEPTOS"></param>
  ''' <param name="mANUALES"></param>
  Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
    Try
      Dim concepto As CLS_CONCEPTO
      Dim vTRABAJADOR As CLS_TRABAJADORc
      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim vANUALES As CLS_COLLECTION_CONCEPTOS
      Dim ImporteSalarioMinimo As Double
      Dim Dia As Integer

      vCONCEPTOS = mCONCEPTOS
      vTRABAJADOR = mTRABAJADOR
      vANUALES = mANUALES

      '******************************Para Comparar el dia 7 de octubre 2019**************************************************'

      ImporteSalarioMinimo = IIf(vCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario,
        gPARAMS02.SalarioMinimoDf)

      Dim Porcentaje_Reduccion_Subsidio As Double = IIf(vCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario,
        gPARAMS02.SalarioMinimoDf)

      Dim DiasMes As Integer = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

      ' Month-to-date absence days, excluding incapacity (DINCAP), DIASM and DIAST days. Assigning
      ' to an Integer rounds any fractional day count.
      Dim vDiasAusencia_ANUAL As Integer = vANUALES("DAUS").AcumuladoMensual
      vDiasAusencia_ANUAL -= (vANUALES("DINCAP").AcumuladoMensual + vANUALES("DIASM").AcumuladoMensual + vANUALES("DIAST").AcumuladoMensual)

      If Dia >= 7 Then vDiasAusencia_ANUAL -= 7 Else vDiasAusencia_ANUAL = 0
      Dim vDiasAusencia_ACTUAL As Integer = vCONCEPTOS("DAUS").Total
      vDiasAusencia_ACTUAL -= (vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total)

      Dim vDiasAusencia_TOTAL As Integer = vDiasAusencia_ANUAL + vDiasAusencia_ACTUAL
      vDiasAusencia_TOTAL = IIf(vDiasAusencia_TOTAL < 0, 0, vDiasAusencia_TOTAL)
      ' The pay days are the days in force (DVIG) plus the pending days (DPEND).
      Dim vDiasPago As Integer = vCONCEPTOS("DVIG").Total + vCONCEPTOS("DPEND").Total
      Dim vTotalMenosDias As Integer = 0

      ' One extra pay day is added only when every one of these holds: a 31-day month, a period
      ' category starting with Q or M, month end, CategoriaFactor "C" with PagoConfianza on, and
      ' operacion "N".
      If DiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin Then
        If vTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
          If operacion = "N" Then vTotalMenosDias = 1
        End If
      End If
      concepto = mCONCEPTOS("52")
      vDiasPago = vDiasPago + vTotalMenosDias

      ' The first three day counts remove incapacity, DIASM and DIAST days. The two subsidy counts
      ' also remove this period's net absences. All five are clamped at zero further down.
      Dim vDiasDesconto_EXENTO As Integer = vDiasPago - (vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total)
      Dim vDiasPago_PATRON As Integer = vDiasPago - (vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total)
      Dim vDiasPago_IMSS As Integer = vDiasPago - (vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total)

      '-- Revisa Dias Dif Subsi +++++++++++++++++++++++++++++++++++++++
      Dim vDiasPago_SUBSI As Integer = vDiasPago - vDiasAusencia_ACTUAL - (vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total)
      Dim vDiasPago_IMSS_SUBSI As Integer = vDiasPago - vDiasAusencia_ACTUAL - (vCONCEPTOS("DINCAP").Total + vCONCEPTOS("DIASM").Total + vCONCEPTOS("DIAST").Total)
      '----------------------------------------------------------------

      vDiasDesconto_EXENTO = IIf(vDiasDesconto_EXENTO < 0, 0, vDiasDesconto_EXENTO)
      vDiasPago_PATRON = IIf(vDiasPago_PATRON < 0, 0, vDiasPago_PATRON)
      vDiasPago_IMSS = IIf(vDiasPago_IMSS < 0, 0, vDiasPago_IMSS)
      vDiasPago_SUBSI = IIf(vDiasPago_SUBSI < 0, 0, vDiasPago_SUBSI)
      vDiasPago_IMSS_SUBSI = IIf(vDiasPago_IMSS_SUBSI < 0, 0, vDiasPago_IMSS_SUBSI)

      '-- VERIFICA SI SE ESTA CAPTURANDO
      If concepto.Capturado Then
        If concepto.Cap1 <> 0 Then
          concepto.Total = concepto.Cap1
          Dim xConcepto2DNOM As CLS_CONCEPTO
          xConcepto2DNOM = mCONCEPTOS("DNOM")
          xConcepto2DNOM.Total += concepto.Cap1
        ElseIf concepto.Cap2 <> 0 Then
          concepto.Total = concepto.Cap2
        ElseIf concepto.Cap3 <> 0 Then
          concepto.Total = concepto.Cap3
        Else
          concepto.Total = 0
        End If

      Else
        '-- SI NO ESTA CAPTURANDO
        '-- Revisa si se inicio la relación laboral y es menor al salario mínimo grvado
        If vTRABAJADOR.SueldoDiario <
            gPARAMS02.SalarioMinimoDf * 1.0452 Then
          '-- Entonces no calcula IMSS
          vCONCEPTOS.Item("52").Total = 0
        Else
          '-- Si ha generado incapacidad... Aqui obtiene el promedio de la incapacidad sumando motiempo extra
          Dim vPromedioIncapacidad As Double = (vCONCEPTOS("DVAC").Total * vCONCEPTOS("21").Total +
                                       vCONCEPTOS("30").Total) / 365

          '-- Obtiene promedio tiempo extra
          Dim vPromedioTiempoExtra As Double = (vCONCEPTOS("10").Total + vCONCEPTOS("19").Total +
                                       vCONCEPTOS("18").Total + vCONCEPTOS("17").Total + vCONCEPTOS("45").Total) /
                                      vDiasPago
          ' Every rate term below applies to the worker's integrated daily salary.
          Dim mSB As Double = vTRABAJADOR.SueldoIntegrado

          ' Rows are sorted newest first, so row 0 is the latest rate set dated on or before the
          ' period's final date. With no rows, every rate stays 0 and every contribution is 0.
          Dim DRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
          Dim DRow As DataRow
          Dim vCPT, vPDT, vCRPT, vIVT, vCVT As Double
          Dim vCVST, vIVST As Integer
          If DRows.Length > 0 Then
            DRow = DRows(0)

            ' Empty (DBNull) rate columns count as 0. vCVST and vIVST are Integer multiples of the
            ' base rate, used as salary caps.
            vCPT = IIf(Not IsDBNull(DRow.Item("cpt")), DRow.Item("cpt"), 0)
            vPDT = IIf(Not IsDBNull(DRow.Item("pdt")), DRow.Item("pdt"), 0)
            vCRPT = IIf(Not IsDBNull(DRow.Item("crpt")), DRow.Item("crpt"), 0)
            vIVT = IIf(Not IsDBNull(DRow.Item("ivt")), DRow.Item("ivt"), 0)
            vCVT = IIf(Not IsDBNull(DRow.Item("cvt")), DRow.Item("cvt"), 0)
            vCVST = IIf(Not IsDBNull(DRow.Item("cvst")), DRow.Item("cvst"), 0)
            vIVST = IIf(Not IsDBNull(DRow.Item("ivst")), DRow.Item("ivst"), 0)
          End If

          Dim CCF As Double
          ' This term charges only the part of the salary above three times the base rate, and it
          ' is floored at zero. For example, (500 - 300) * 1.1% * 15 days = 33.
          CCF = (mSB - (ImporteSalarioMinimo * 3)) * (vCPT / 100) * vDiasDesconto_EXENTO

          If CCF < 0 Then CCF = 0

          Dim PDT As Double
          ' The PDT and CRPT terms charge the full salary times their rate times their day count.
          PDT = mSB * (vPDT / 100) * vDiasPago_PATRON

          Dim CRPT As Double
          CRPT = (mSB * (vCRPT / 100)) * vDiasPago_IMSS

          Dim IVST As Double

          ' The salary used is capped at vIVST times the base rate. For example, with vIVST 25 and
          ' a base rate of 100, a salary of 3000 is charged as 2500.
          If vTRABAJADOR.SueldoIntegrado >= (vIVST * ImporteSalarioMinimo) Then
            IVST = ImporteSalarioMinimo * vIVST * (vIVT / 100) * vDiasPago_SUBSI
          Else
            IVST = vTRABAJADOR.SueldoIntegrado * (vIVT / 100) * vDiasPago_SUBSI
          End If

          Dim CVST As Double
          ' Applies the same cap to the cvt rate, using the vCVST multiple and the subsidy day
          ' count that also nets out absences.
          If vTRABAJADOR.SueldoIntegrado >= (vCVST * ImporteSalarioMinimo) Then
            CVST = ImporteSalarioMinimo * vCVST * (vCVT / 100) * vDiasPago_IMSS_SUBSI
          Else
            CVST = vTRABAJADOR.SueldoIntegrado * (vCVT / 100) * vDiasPago_IMSS_SUBSI
          End If

          '----------Subsidio --------------------------------------'
          '-- Revisa Dias Dif Subsi +++++++++++++++++++++++++++++++++++++++
          Dim CCF_SUBSI As Double = CCF
          Dim ivst_subsi As Double = IVST
          Dim cvst_subsi As Double = CVST
          '----------------------------------------------------------------

          If CCF < 0 Then CCF = 0

          ' 52 is the sum of all five terms, and 52A repeats only the two capped terms, IVST and
          ' CVST.
          vCONCEPTOS("52").Total = CCF + PDT + CRPT + IVST + CVST
          vCONCEPTOS("52A").Total = IVST + CVST

        End If

      End If

    Catch ex As Exception
      MessageBox.Show("d_52_IMSS_ : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' 53A CUOTA SINDICAL EXTRAORDINARIA
  ''' </summary>
  ''' <param name="mTRABAJADOR"></param>
  ''' <param name="mPERIODO"></param>
  ''' <param name="mCONCEPTOS"></param>
  ''' <param name="mANUALES"></param>
  ''' <param name="mSALDOS"></param>
  ''' <param name="mTIEMPoEXTRA"></param>
  Public Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim VTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      ' Same pattern as 51C: only a captured Cap1 sets the Total, and the exempt and taxed parts
      ' are always zeroed.
      If VCONCEPTOS.Item("53A").Capturado Then
        VCONCEPTOS.Item("53A").Total = VCONCEPTOS.Item("53A").Cap1
      End If
      VCONCEPTOS.Item("53A").Exento = 0
      VCONCEPTOS.Item("53A").Gravado = 0
    Catch ex As Exception
      MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
    End Try
  End Function
  ''' <summary>
  ''' 54 FONDO DE AHORRO
  ''' 54A FONDO DE AHORRO RECUPERABLE
  ''' </summary>
  ''' <param name="mTRABAJADOR"></param>
  ''' <param name="mPERIODO"></param>
  ''' <param name="mCONCEPTOS"></param>
  ''' <param name="mSALDOS"></param>
  ''' <param name="mANUALES"></param>
  Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim VTRABAJADOR As CLS_TRABAJADORc
      Dim VCONCEPTOS As CLS_COLLECTION_CONCEPTOS
      Dim VSALDOS As CLS_SALDOS_COLLECTION
      Dim VANUALES As CLS_COLLECTION_CONCEPTOS
      Dim SaldoFondo54, SaldoFonda54, SaldoFondo69 As CLS_SALDOS
      Dim DiaAplicaCargo As Integer
      Dim MesAplicaCargo As Integer
      Dim AnioAplicaCargo As Integer
      Dim FechaAplicaCargo As Date
      Dim MesActual As Integer
      Dim AnioActual As Integer
      Dim Operador As Integer
      Dim Bandera As Boolean
      Dim Importe71 As Double
      Dim ImporteGeneradoFonda As Double
      Dim SubTotalFonda As Double
      Dim SaldoCorteBono As Double
      Dim Encontrado As Boolean
      Dim Proyecta As Integer

      VTRABAJADOR = mTRABAJADOR
      VCONCEPTOS = mCONCEPTOS
      VANUALES = mANUALES
      VSALDOS = mSALDOS
      ' A captured Cap1 sets both the savings-fund deduction 54 and its recoverable counterpart
      ' 54A to the same amount.
      If VCONCEPTOS.Item("54").Capturado Then
        VCONCEPTOS.Item("54").Total = VCONCEPTOS.Item("54").Cap1
        VCONCEPTOS.Item("54A").Total = VCONCEPTOS.Item("54").Cap1
      Else
        If VCONCEPTOS.Item("54").Capturado Then
          VCONCEPTOS.Item("54").Total = VCONCEPTOS.Item("54").Cap1
          VCONCEPTOS.Item("54A").Total = VCONCEPTOS.Item("54").Cap1
        Else
          ' Otherwise both 54 and 54A copy the current Total of concept 42, so 42 must be
          ' calculated before this runs. Each Saldo is refreshed only when the balances collection
          ' has an entry for that code.
          VCONCEPTOS.Item("54").Total = VCONCEPTOS.Item("42").Total
          VCONCEPTOS.Item("54A").Total = VCONCEPTOS.Item("42").Total
          If VSALDOS.Item("54") IsNot Nothing Then
            VCONCEPTOS.Item("54").Saldo = VSALDOS.Item("54").Saldo
          End If
          If VSALDOS.Item("54A") IsNot Nothing Then
            VCONCEPTOS.Item("54A").Saldo = VSALDOS.Item("54A").Saldo
          End If
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
    End Try
  End Function

End Class
