' Computes the amounts for a group of earning concepts on one worker's payroll and splits each
' into an exempt part (Exento) and a taxable part (Gravado). Every method works on a shared
' concept collection keyed by code. It reads captured inputs (Cap1–Cap3, Capturado) and companion
' entries, and writes results back into that same collection. Limits come from the global
' gPARAMS02 parameters, either UMA_Diario or SalarioMinimoDf. The vacation-premium methods also
' add to the EXEN and PGR1 running totals, so they depend on the vacation concepts being computed
' first. Any exception is caught and shown in a message box, and the calculation carries on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_PM_PELRIRIO
  Implements I_FORMULARIO

  ''' <summary>
  ''' Computes concept 18. Captured days (Cap1) are paid at double the daily salary. Otherwise the
  ''' captured amount (Cap2) is used. Half of the total is exempt, capped by a multiple of the daily
  ''' base. The exempt part is mirrored into EX18.
  ''' </summary>
  Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      ' The daily base is UMA_Diario only when AplicaUma is the exact text "SI". Any other value
      ' falls back to SalarioMinimoDf.
      Dim dBASEEXCENTO As Double = IIf(vCONCEPTOS("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

      ' When the concept is not captured, Total keeps whatever value it already held, and only the
      ' exemption split below is recalculated.
      If vCONCEPTOS("18").Capturado Then
        If vCONCEPTOS("18").Cap1 <> 0 Then 'dias
          vCONCEPTOS("18").Total = vCONCEPTOS("18").Cap1 * vTRABAJADOR.SueldoDiario * 2
        ElseIf vCONCEPTOS("18").Cap2 <> 0 Then
          vCONCEPTOS("18").Total = vCONCEPTOS("18").Cap2
        Else
          vCONCEPTOS("18").Total = 0
        End If
      End If

      vCONCEPTOS("18").Exento = 0
      ' Cap1 below 2 includes 0, which is the case where the total came from Cap2. Example: Cap1 =
      ' 3 and SueldoDiario = 500 give Total 3000 and half of 1500. With a base of 100 the cap is
      ' 10 × 100 = 1000, so Exento = 1000 and Gravado = 2000.
      If vCONCEPTOS("18").Cap1 < 2 Then
        If (vCONCEPTOS("18").Total / 2) > (dBASEEXCENTO * 5) Then
          vCONCEPTOS("18").Exento = (dBASEEXCENTO * 5)
        Else
          vCONCEPTOS("18").Exento = (vCONCEPTOS("18").Total / 2)
        End If
      Else
        If (vCONCEPTOS("18").Total / 2) > (dBASEEXCENTO * 10) Then
          vCONCEPTOS("18").Exento = (dBASEEXCENTO * 10)
        Else
          vCONCEPTOS("18").Exento = (vCONCEPTOS("18").Total / 2)
        End If
      End If

      vCONCEPTOS("EX18").Total = vCONCEPTOS("18").Exento
      ' Gravado is derived after Exento, so it is never negative while Exento ≤ Total. Half the
      ' total or the cap, whichever is smaller, keeps that true.
      vCONCEPTOS("18").Gravado = vCONCEPTOS("18").Total - vCONCEPTOS("18").Exento

    Catch ex As Exception
      MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Computes concept 19 from a day count multiplied by the daily salary and the PrimaDominical
  ''' factor. The exemption is one daily base per day, mirrored into EX19.
  ''' </summary>
  Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      ' Cap2 takes priority over Cap1. The exclusion checks further down apply only on the Cap1
      ' path.
      If vCONCEPTOS("19").Cap1 <> 0 Or vCONCEPTOS("19").Cap2 <> 0 Or vCONCEPTOS("19").Capturado Then
        If vCONCEPTOS("19").Cap2 <> 0 Then
          ' Example: Cap2 = 2, SueldoDiario = 400 and PrimaDominical = 0.25 give 200. With a base
          ' of 100 the exempt cap is 100 × 2 = 200. The total is not greater than that, so all 200
          ' is exempt.
          vCONCEPTOS("19").Total = vCONCEPTOS("19").Cap2 * vTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical 'dias

          Dim dBASEEXCENTO As Double = IIf(vCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
          If vCONCEPTOS("19").Total > (dBASEEXCENTO * vCONCEPTOS("19").Cap2) Then
            vCONCEPTOS("EX19").Total = dBASEEXCENTO * vCONCEPTOS("19").Cap2
            vCONCEPTOS("19").Exento = dBASEEXCENTO * vCONCEPTOS("19").Cap2
            vCONCEPTOS("19").Gravado = vCONCEPTOS("19").Total - vCONCEPTOS("19").Exento
          Else
            vCONCEPTOS("EX19").Total = vCONCEPTOS("19").Total
            vCONCEPTOS("19").Exento = vCONCEPTOS("19").Total
            vCONCEPTOS("19").Gravado = vCONCEPTOS("19").Total - vCONCEPTOS("19").Exento
          End If
        ElseIf vCONCEPTOS("19").Cap1 <> 0 Then
          ' Wrapping the key in commas makes "1" not match ",12,". The parameter list therefore
          ' needs leading and trailing commas for its first and last entries to match. InStr
          ' returns a position, and any nonzero position counts as True.
          If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & vTRABAJADOR.TipoTrabajador.Trim & ",") Then
            ' An excluded worker gets Capturado cleared and the method returns at once. Total,
            ' Exento and EX19 are left as they were.
            vCONCEPTOS("19").Capturado = False
            Exit Function
          End If

          If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & vTRABAJADOR.ClaveDepartamento.Trim & ",") Then
            vCONCEPTOS("19").Capturado = False
            Exit Function
          End If

          If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & vTRABAJADOR.ClavePuesto.Trim & ",") Then
            vCONCEPTOS("19").Capturado = False
            Exit Function
          End If

          ' Workers whose first or second rest day is "DOMINGO" are skipped the same way as the
          ' excluded lists.
          If vTRABAJADOR.Descanso1.Trim = "DOMINGO" Or vTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
            vCONCEPTOS("19").Capturado = False
            Exit Function
          End If

          vCONCEPTOS("19").Total = vCONCEPTOS("19").Cap1 * vTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical 'dias

          Dim dBASEEXCENTO As Double = IIf(vCONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
          If vCONCEPTOS("19").Total > (dBASEEXCENTO * vCONCEPTOS("19").Cap1) Then
            vCONCEPTOS("EX19").Total = dBASEEXCENTO * vCONCEPTOS("19").Cap1
            vCONCEPTOS("19").Exento = dBASEEXCENTO * vCONCEPTOS("19").Cap1
            vCONCEPTOS("19").Gravado = vCONCEPTOS("19").Total - vCONCEPTOS("19").Exento
          Else
            vCONCEPTOS("EX19").Total = vCONCEPTOS("19").Total
            vCONCEPTOS("19").Exento = vCONCEPTOS("19").Total
            vCONCEPTOS("19").Gravado = vCONCEPTOS("19").Total - vCONCEPTOS("19").Exento
          End If
        End If
      End If

    Catch ex As Exception
      MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Computes concept 20 as days × daily salary, or as a captured amount. The whole result is
  ''' taxable.
  ''' </summary>
  Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      ' With Cap1 captured, the day count is copied into DVAC.Cap1. Without capture, DVAC.Total is
      ' taken as the day count and written back into Cap1. The two entries therefore stay in step
      ' in both directions.
      If vCONCEPTOS("20").Capturado Then
        If vCONCEPTOS("20").Cap1 <> 0 Then
          vCONCEPTOS("20").Total = vCONCEPTOS("20").Cap1 * vTRABAJADOR.SueldoDiario
          vCONCEPTOS("DVAC").Cap1 = vCONCEPTOS("20").Cap1
        Else
          vCONCEPTOS("20").Total = vCONCEPTOS("20").Cap2
        End If
      ElseIf vCONCEPTOS("DVAC").Total > 0 Then
        vCONCEPTOS("20").Total = vTRABAJADOR.SueldoDiario * vCONCEPTOS("DVAC").Total
        vCONCEPTOS("20").Cap1 = vCONCEPTOS("DVAC").Total
      End If

      vCONCEPTOS("20").Exento = 0
      vCONCEPTOS("20").Gravado = vCONCEPTOS("20").Total - vCONCEPTOS("20").Exento

    Catch ex As Exception
      MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Mirrors p_20_VACACIONES_ for concept 20F, using DVAA as the companion day-count entry instead
  ''' of DVAC.
  ''' </summary>
  Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      If vCONCEPTOS("20F").Capturado Then
        If vCONCEPTOS("20F").Cap1 <> 0 Then
          vCONCEPTOS("20F").Total = vCONCEPTOS("20F").Cap1 * vTRABAJADOR.SueldoDiario
          vCONCEPTOS("DVAA").Cap1 = vCONCEPTOS("20F").Cap1
        Else
          vCONCEPTOS("20F").Total = vCONCEPTOS("20F").Cap2
        End If
      ElseIf vCONCEPTOS("DVAA").Total > 0 Then
        vCONCEPTOS("20F").Total = vTRABAJADOR.SueldoDiario * vCONCEPTOS("DVAA").Total
        vCONCEPTOS("20F").Cap1 = vCONCEPTOS("DVAA").Total
      End If

      vCONCEPTOS("20F").Exento = 0
      vCONCEPTOS("20F").Gravado = vCONCEPTOS("20F").Total - vCONCEPTOS("20F").Exento

    Catch ex As Exception
      MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Computes concept 20C. A captured Cap1 is taken as the amount itself, not as days. Otherwise
  ''' the day count comes from SEPVA.Total.
  ''' </summary>
  Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try

      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

      If vCONCEPTOS("20C").Capturado Then
        vCONCEPTOS("20C").Total = vCONCEPTOS("20C").Cap1
      Else
        ' The day count is stored in Cap1 before pricing, so Cap1 always shows the days used in
        ' the non-captured branch.
        Dim nDIAS As Double = vCONCEPTOS("SEPVA").Total
        vCONCEPTOS("20C").Cap1 = nDIAS
        vCONCEPTOS("20C").Total = nDIAS * vTRABAJADOR.SueldoDiario
      End If

      vCONCEPTOS("20C").Exento = 0
      vCONCEPTOS("20C").Gravado = vCONCEPTOS("20C").Total - vCONCEPTOS("20C").Exento

    Catch ex As Exception
      MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Entry point for concept 21. Captured values are handled inline with a fixed 15-day exempt cap.
  ''' Otherwise control is handed to one of three calculators, chosen by TipoPrimaVacacional.
  ''' </summary>
  Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim vPERIODO As CLS_PERIODO = mPERIODO
      Dim vCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

      ' The exempt ceiling is 15 daily bases. Example: a base of 100 gives 1500.
      Dim dBASEEXCENTO As Double = IIf(vCONCEPTOS("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
      If vCONCEPTOS("21").Capturado Then 'Estado Propio
        If vCONCEPTOS("21").Cap1 <> 0 Then 'dias
          vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap1 * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)
        ElseIf vCONCEPTOS("21").Cap2 <> 0 Then   'importe
          vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap2
        Else
          vCONCEPTOS("21").Total = 0
        End If

        ' EX21 is reset first so that a zero total leaves it at 0. In that case Exento and Gravado
        ' are not touched.
        vCONCEPTOS("EX21").Total = 0
        If vCONCEPTOS("21").Total <> 0 Then
          If (dBASEEXCENTO > vCONCEPTOS("21").Total) Then
            vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
            vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
          Else
            vCONCEPTOS("EX21").Total = (dBASEEXCENTO)
            vCONCEPTOS("21").Exento = (dBASEEXCENTO)
            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
          End If
        End If

        ' This captured path returns without adding to EXEN or PGR1, unlike the three calculators
        ' it bypasses.
        Exit Function
      End If

      ' Only "P", "A" and "C" dispatch. Any other value leaves concept 21 unchanged.
      If gPARAMS02.TipoPrimaVacacional = "P" Then
        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(vTRABAJADOR, vPERIODO, vCONCEPTOS, vCONCEPTOSANUALES)
      ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(vTRABAJADOR, vPERIODO, vCONCEPTOS, vCONCEPTOSANUALES)
      ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(vTRABAJADOR, vPERIODO, vCONCEPTOS, vCONCEPTOSANUALES)
      End If

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Prices concept 21 as a percentage (f_pvaca) of the vacation pay already computed in concepts
  ''' 20 and 20A. It then caps the exemption by what remains of the yearly 15-day allowance.
  ''' </summary>
  Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim vPERIODO As CLS_PERIODO = mPERIODO
      Dim vCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


      Dim dBASEEXCENTO As Double = IIf(vCONCEPTOS("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
      ' When reached through p_21_PRIMA_VACACIONAL_, this branch never runs, because that method
      ' returns before dispatching if Capturado is set.
      If vCONCEPTOS("21").Capturado Then 'Estado Propio
        If vCONCEPTOS("21").Cap1 <> 0 Then 'dias
          vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap1 * vTRABAJADOR.SueldoDiario * (vTRABAJADOR.f_pvaca / 100)
        ElseIf vCONCEPTOS("21").Cap2 <> 0 Then 'importe
          vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap2
        ElseIf vCONCEPTOS("21").Cap3 <> 0 Then 'Porcentaje
          ' Cap3 is read as a percentage of the 20 + 20A totals.
          vCONCEPTOS("21").Total = (vCONCEPTOS("20").Total + vCONCEPTOS("20A").Total) * (vCONCEPTOS("21").Cap3 / 100)
        Else
          vCONCEPTOS("21").Total = 0
        End If

      Else
        ' Depends on p_20_VACACIONES_ and the 20A concept having run earlier in the same
        ' calculation. Example: a 20 total of 3000, 20A at 0 and f_pvaca = 25 give 750. Cap1
        ' records the combined days.
        vCONCEPTOS("21").Total = (vCONCEPTOS("20").Total + vCONCEPTOS("20A").Total) * (vTRABAJADOR.f_pvaca / 100)
        vCONCEPTOS("21").Cap1 = vCONCEPTOS("20").Cap1 + vCONCEPTOS("20A").Cap1
      End If

      ' With annual totals present, the allowance is shared across the year's payrolls. Without
      ' them, the full 15-day base is available on every call.
      If Not vCONCEPTOSANUALES Is Nothing Then
        Dim concAnual As CLS_CONCEPTO
        concAnual = vCONCEPTOSANUALES("EX21")
        Dim exentoAcumuladoMultiImp As Double

        ' In the first period of the year the full base is available. Later periods subtract the
        ' EX21 already accumulated this year.
        If vPERIODO.IsAnioInicio = True Then
          exentoAcumuladoMultiImp = dBASEEXCENTO
        Else
          ' When the base and the accumulated amount print as the same text, the remainder is set
          ' to 0 instead of being taken from the subtraction.
          If dBASEEXCENTO.ToString = concAnual.AcumuladoAnual.ToString Then
            exentoAcumuladoMultiImp = 0
          Else
            exentoAcumuladoMultiImp = dBASEEXCENTO - concAnual.AcumuladoAnual
          End If
        End If

        ' The remainder is clamped to 0 so that a year that has overspent the allowance does not
        ' produce a negative exemption.
        If exentoAcumuladoMultiImp < 0 Then
          exentoAcumuladoMultiImp = 0
        End If

        ' Example: base 1500, accumulated 1200, remainder 300 and total 750. The middle branch
        ' gives EX21 = 300, adds 450 to PGR1, and sets Gravado = 450.
        If exentoAcumuladoMultiImp > vCONCEPTOS("21").Total Then
          vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
          vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
          vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
        ElseIf exentoAcumuladoMultiImp > 0 Then
          vCONCEPTOS("EX21").Total = exentoAcumuladoMultiImp
          ' Of these three branches, only this one adds the part above the remaining exemption to PGR1.
          vCONCEPTOS("PGR1").Total += vCONCEPTOS("21").Total - exentoAcumuladoMultiImp
          vCONCEPTOS("21").Exento = exentoAcumuladoMultiImp
          vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
        Else
          vCONCEPTOS("EX21").Total = 0
          vCONCEPTOS("21").Exento = 0
          vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
        End If
      Else
        ' Here a total equal to the base counts as fully exempt, because the comparison is >=.
        If dBASEEXCENTO >= vCONCEPTOS("21").Total Then
          vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
          vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
          vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
        Else
          vCONCEPTOS("EX21").Total = (dBASEEXCENTO)
          vCONCEPTOS("PGR1").Total += vCONCEPTOS("21").Total - dBASEEXCENTO
          vCONCEPTOS("21").Exento = (dBASEEXCENTO)
          vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
        End If
      End If

      ' EXEN accumulates with +=, so running this calculator twice in one calculation would count
      ' EX21 twice.
      vCONCEPTOS("EXEN").Total += vCONCEPTOS("EX21").Total

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Pays concept 21 only in the payroll window that contains the worker's hiring anniversary. The
  ''' days and the percentage are looked up by worker type and years of service.
  ''' </summary>
  Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim vPERIODO As CLS_PERIODO = mPERIODO
      Dim vCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

      Dim dBASEEXCENTO As Double = IIf(vCONCEPTOS("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))

      Dim dVACACIONES As Integer = 0
      Dim dPORCENTAJEPV As Integer = 0
      ' An unset FechaIngreso, equal to the default Date value, falls back to FechaAlta.
      Dim fechaAlta As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
      ' A 29 February hire date is moved to the 28th in non-leap periods. That keeps the day/month
      ' text built below a valid date in the period's year.
      If vPERIODO.IsBisiesto = False And fechaAlta.Day.ToString = "29" And fechaAlta.Month.ToString = "2" Then
        fechaAlta = fechaAlta.AddDays(-1)
      End If
      ' The anniversary is built as day/month/year text in the period's year. The window
      ' comparisons below convert it back to a Date.
      Dim dFECHA_VACACIONAL As String = fechaAlta.Day.ToString & "/" & fechaAlta.Month.ToString & "/" & vPERIODO.Ejercicio.ToString.Trim
      Dim dANTIGUEDAD As Double
      Dim mes_inicio As Date
      Dim mes_fin As Date
      Dim periodo_vac As Boolean = False

      ' "PA" uses the period's own dates. "IM" and "FM" use the whole accumulation month, firing
      ' only in its first or last period respectively. Any other frequency leaves periodo_vac
      ' False, so nothing is priced.
      If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
        mes_inicio = vPERIODO.FechaInicial
        mes_fin = vPERIODO.FechaFinal
        periodo_vac = True
      End If

      If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
        mes_inicio = CDate("1/" & vPERIODO.MesAcumula & "/" & vPERIODO.Ejercicio)
        mes_fin = CDate(vPERIODO.Dias_Mes & "/" & vPERIODO.MesAcumula & "/" & vPERIODO.Ejercicio)
        If vPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
          periodo_vac = True
        End If

        If vPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
          periodo_vac = True
        End If
      End If

      ' Requiring the hire date before the window start excludes a hire whose anniversary falls in
      ' the same window as the hire itself.
      If periodo_vac = True And fechaAlta < mes_inicio And mes_inicio <= dFECHA_VACACIONAL And mes_fin >= dFECHA_VACACIONAL Then

        ' Seniority counts days from hire to two months before the period start, divides by 365,
        ' truncates, then adds 1. Example: hire 2019-03-10 and period start 2024-03-01 give 1758
        ' days to 2024-01-01. That is 4.8, truncated to 4, then 5.
        dANTIGUEDAD = DateDiff(DateInterval.Day, fechaAlta, vPERIODO.FechaInicial.AddMonths(-2)) / 365
        dANTIGUEDAD = CDbl(Decimal.Truncate(dANTIGUEDAD))
        dANTIGUEDAD += 1
        Dim regTABLAS As DataRow()
        ' Single quotes in the worker type are doubled so the DataTable filter text stays well
        ' formed. If no row matches, days and percentage stay 0, and the total becomes 0.
        regTABLAS = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & dANTIGUEDAD & "'")

        If regTABLAS.Length > 0 Then
          dVACACIONES = regTABLAS(0)("dias_vacaciones")
          dPORCENTAJEPV = regTABLAS(0)("porcentaje_prima")
        End If

        ' dPORCENTAJEPV is an Integer, but "/" yields a Double, so 25 becomes 0.25 rather than 0.
        vCONCEPTOS("21").Total = dVACACIONES * vTRABAJADOR.SueldoDiario * (dPORCENTAJEPV / 100)
        vCONCEPTOS("21").Cap1 = dVACACIONES

        Dim dBASEEXCENTO_T As Double
        If Not vCONCEPTOSANUALES Is Nothing Then
          Dim concAnual As CLS_CONCEPTO
          concAnual = vCONCEPTOSANUALES("EX21")
          If vPERIODO.IsAnioInicio = True Then
            dBASEEXCENTO_T = dBASEEXCENTO
          Else
            If dBASEEXCENTO.ToString.Trim = concAnual.AcumuladoAnual.ToString.Trim Then
              dBASEEXCENTO_T = 0
            Else
              dBASEEXCENTO_T = dBASEEXCENTO - concAnual.AcumuladoAnual
            End If
          End If

          If dBASEEXCENTO_T < 0 Then
            dBASEEXCENTO_T = 0
          End If

          ' In this annual branch nothing is added to PGR1. Only the branch without annual totals
          ' adds the excess to PGR1.
          If dBASEEXCENTO_T > vCONCEPTOS("21").Total Then
            vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
            vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
          ElseIf dBASEEXCENTO_T > 0 Then
            vCONCEPTOS("EX21").Total = dBASEEXCENTO_T
            vCONCEPTOS("21").Exento = dBASEEXCENTO_T
            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
          ElseIf dBASEEXCENTO_T = 0 Then
            vCONCEPTOS("EX21").Total = 0
            vCONCEPTOS("21").Exento = 0
            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
          End If
        Else
          If dBASEEXCENTO < vCONCEPTOS("21").Total Then
            vCONCEPTOS("EX21").Total = dBASEEXCENTO
            vCONCEPTOS("PGR1").Total += vCONCEPTOS("21").Total - dBASEEXCENTO
            vCONCEPTOS("21").Exento = dBASEEXCENTO
            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
          Else
            vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
            vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
            vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
          End If
        End If

      End If

      ' Runs even when no anniversary falls in the window, adding whatever EX21 already holds to
      ' EXEN.
      vCONCEPTOS("EXEN").Total += vCONCEPTOS("EX21").Total

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Handles concept 21 when it is captured, or when an amount is given in Cap3. Here Cap2 is a
  ''' percentage and Cap3 an amount, unlike the other calculators.
  ''' </summary>
  Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
      Dim vPERIODO As CLS_PERIODO = mPERIODO
      Dim vCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

      Dim dBASEEXCENTO As Double = IIf(vCONCEPTOS("21").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
      If vCONCEPTOS("21").Capturado Or vCONCEPTOS("21").Cap3 <> 0 Then
        ' Both days (Cap1) and percentage (Cap2) are needed to price by salary. With either one
        ' missing, Cap3 is taken as the total.
        If vCONCEPTOS("21").Cap1 <> 0 AndAlso vCONCEPTOS("21").Cap2 <> 0 Then
          vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap1 * vTRABAJADOR.SueldoDiario * (vCONCEPTOS("21").Cap2 / 100)
        Else
          vCONCEPTOS("21").Total = vCONCEPTOS("21").Cap3
        End If
      End If

      If Not vCONCEPTOSANUALES Is Nothing Then

        Dim concAnual As CLS_CONCEPTO
        concAnual = vCONCEPTOSANUALES("EX21")

        Dim exentoAcumuladoMultiImp As Double

        If vPERIODO.IsAnioInicio = True Then
          exentoAcumuladoMultiImp = dBASEEXCENTO
        Else
          ' Unlike the proportional calculator, the remainder here is a plain subtraction, clamped
          ' to 0 below.
          exentoAcumuladoMultiImp = dBASEEXCENTO - concAnual.AcumuladoAnual
        End If

        If exentoAcumuladoMultiImp < 0 Then
          exentoAcumuladoMultiImp = 0
        End If

        ' When the remainder is not above the total, the whole remainder becomes exempt, and no
        ' excess is added to PGR1 here.
        If exentoAcumuladoMultiImp > vCONCEPTOS("21").Total Then
          vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
          vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
          vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
        Else
          vCONCEPTOS("EX21").Total = exentoAcumuladoMultiImp
          vCONCEPTOS("21").Exento = exentoAcumuladoMultiImp
          vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
        End If
      Else
        ' The total becomes fully exempt only when it is positive and below the base. In every
        ' other case Exento is set to the full base.
        If dBASEEXCENTO > vCONCEPTOS("21").Total And vCONCEPTOS("21").Total > 0 Then
          vCONCEPTOS("EX21").Total = vCONCEPTOS("21").Total
          vCONCEPTOS("21").Exento = vCONCEPTOS("21").Total
          vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
        Else
          vCONCEPTOS("EX21").Total = (dBASEEXCENTO)
          vCONCEPTOS("21").Exento = (dBASEEXCENTO)
          vCONCEPTOS("21").Gravado = vCONCEPTOS("21").Total - vCONCEPTOS("21").Exento
        End If
      End If

      vCONCEPTOS("EXEN").Total += vCONCEPTOS("EX21").Total

    Catch ex As Exception
      MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Concept 22 takes a captured Cap1 as its amount. A non-captured total is kept as is, and in
  ''' both cases it is fully taxable.
  ''' </summary>
  Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      If vCONCEPTOS("22").Capturado Then
        vCONCEPTOS("22").Total = vCONCEPTOS("22").Cap1
      End If

      vCONCEPTOS("22").Exento = 0
      vCONCEPTOS("22").Gravado = vCONCEPTOS("22").Total - vCONCEPTOS("22").Exento

    Catch ex As Exception
      MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
    End Try

  End Function


  ''' <summary>
  ''' Concept 29 follows the same rule as concept 22: captured Cap1 is the amount, with no
  ''' exemption.
  ''' </summary>
  Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

    Try

      Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      If vCONCEPTOS("29").Capturado Then
        vCONCEPTOS("29").Total = vCONCEPTOS("29").Cap1
      End If

      vCONCEPTOS("29").Exento = 0
      vCONCEPTOS("29").Gravado = vCONCEPTOS("29").Total - vCONCEPTOS("29").Exento

    Catch ex As Exception
      MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
    End Try

  End Function

End Class
