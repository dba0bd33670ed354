' Computes payroll deduction concepts for one worker and period, each method writing results into
' concept items keyed by code in the shared concepts collection. Most methods first check
' Capturado and, if it is set, take the captured value (Cap1, sometimes Cap2); otherwise they
' derive the amount from day-count concepts, worker data, the global parameters in gPARAMS02 and
' global tables such as dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Some
' methods read totals that other methods write: d_55 reads concept 52, d_66 reads concept 56, and
' d_54 reads concept 42, so those concepts must be computed first. No method returns a value.
' Exceptions are shown in a message box and not rethrown, so totals already written before the
' failure stay in place.
Imports LORVAVEX.ESPIRIT.BO
Imports LORVAVEX.ESPIRIT.DAL
Imports LORVAVEX.ESPIRIT.BO.FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_LOGIN
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms

Partial Public Class CLS_TALVITIA
  Implements I_FORMULARIO

  ''' <summary>
  ''' Builds concept 52 from five employer components, each a rate times a daily base times a day
  ''' count, and also writes the last two components into 52A. The day counts come from this
  ''' period's day concepts minus incapacity-type days (DINCAP, DIASM, DIAST), and the rates come
  ''' from the newest dbPORCIMSS row dated on or before the period end.
  ''' </summary>
  Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Dim m52 As CLS_CONCEPTO
    Dim mTRA As CLS_TRABAJADORc
    Dim mCON As CLS_COLLECTION_CONCEPTOS
    Dim mMANUAL As CLS_COLLECTION_CONCEPTOS
    Try
      mCON = mCONCEPTOS
      mTRA = mTRABAJADOR
      mMANUAL = mANUALES

      Dim SBC As Double
      Dim uma As Double

      ' Both values take UMA_Diario when concept 52 has AplicaUma = "SI" and SalarioMinimoDf
      ' otherwise. Only uma is used below, as the unit for the three-times threshold and for the
      ' cap multiples.
      SBC = IIf(mCON.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
      uma = IIf(mCON.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

      Dim diasDelmes As Integer
      ' Only the value 31 matters: it is one of the conditions for adding the extra day to
      ' Dias_Sindicato further down.
      diasDelmes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
      Dim montoAcumDiasAusentismo As Integer
      ' The monthly accumulated absence days, net of the accumulated incapacity-type days. CInt
      ' rounds to the nearest even integer on .5, so 2.5 becomes 2.
      montoAcumDiasAusentismo = CInt(mANUALES.Item("DAUS").AcumuladoMensual)
      montoAcumDiasAusentismo = montoAcumDiasAusentismo - (mANUALES.Item("DINCAP").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual)
      Dim DiasSubsidioIncapacidad As Integer
      If DiasSubsidioIncapacidad >= 7 Then
        montoAcumDiasAusentismo = montoAcumDiasAusentismo - 7
      Else
        montoAcumDiasAusentismo = 0
      End If

      Dim Dias_Prima_Vacacional As Integer

      Dim Dias_Sindicato As Integer
      Dim Integrable_Actual As Integer
      Dim PrimaDominical As Integer
      ' Integrable_Actual is this period's absence days (DAUS) net of this period's
      ' incapacity-type days. Prima_Vaca and DIAS_SINCAC subtract it below.
      Integrable_Actual = CInt(mCON.Item("DAUS").Total)
      Integrable_Actual = Integrable_Actual - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total)
      Dias_Prima_Vacacional = montoAcumDiasAusentismo + Integrable_Actual
      Dias_Prima_Vacacional = IIf(Dias_Prima_Vacacional < 0, 0, Dias_Prima_Vacacional)
      ' Paid days in the period, the base for every day count below. CInt rounds the summed
      ' Double, so a total of 14.5 becomes 14.
      Dias_Sindicato = CInt(mCON.Item("DVIG").Total + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total + mCON.Item("SEPD").Total + mCON.Item("DVAA").Total + mCON.Item("SEPVA").Total)
      PrimaDominical = 0
      ' Adds one day when the month has 31 days, the period category starts with Q or M, the
      ' period closes the month, the worker's CategoriaFactor is "C" and PagoConfianza is on. For
      ' example, a 15-day fortnight becomes 16 days.
      If diasDelmes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRA.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
        PrimaDominical = 1
      End If
      m52 = mCON.Item("52")
      Dias_Sindicato = Dias_Sindicato + PrimaDominical

      Dim LUNES As Integer
      Dim Jueves As Integer
      Dim Prima_DOM As Integer
      Dim Prima_Vaca As Integer
      Dim DIAS_SINCAC As Integer

      ' LUNES, Jueves and Prima_DOM hold the same value: paid days minus incapacity-type days.
      ' Prima_Vaca and DIAS_SINCAC also subtract Integrable_Actual. For example, with 16 paid
      ' days, 2 incapacity days and Integrable_Actual 1, the first three are 14 and the last two
      ' are 13.
      LUNES = CInt(Dias_Sindicato - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total))
      Jueves = CInt(Dias_Sindicato - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total))
      Prima_DOM = CInt(Dias_Sindicato - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total))
      Prima_Vaca = CInt(Dias_Sindicato - Integrable_Actual - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total))
      DIAS_SINCAC = CInt(Dias_Sindicato - Integrable_Actual - (mCON.Item("DINCAP").Total + mCON.Item("DIASM").Total + mCON.Item("DIAST").Total))

      ' Negative day counts are raised to 0, so no component can turn negative through its day
      ' factor.
      LUNES = IIf(LUNES < 0, 0, LUNES)
      Jueves = IIf(Jueves < 0, 0, Jueves)
      Prima_DOM = IIf(Prima_DOM < 0, 0, Prima_DOM)
      Prima_Vaca = IIf(Prima_Vaca < 0, 0, Prima_Vaca)
      DIAS_SINCAC = IIf(DIAS_SINCAC < 0, 0, DIAS_SINCAC)

      ' A captured value replaces the whole calculation, and 52A is left untouched in that case.
      If m52.Capturado Then
        m52.Total = m52.Cap1
      Else
        'Cuota Fija (Patronal)
        If mTRA.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
          ' Below the threshold the total is 0, and 52A keeps whatever value it already had.
          mCON.Item("52").Total = 0
        Else
          Dim d26 As Double
          Dim d34 As Double

          d26 = (mCON.Item("DVAC").Total + mCON.Item("DVAA").Total + mCON.Item("SEPVA").Total) * mCON.Item("21").Total + mCON.Item("30").Total
          d26 = d26 / 365

          d34 = mCON.Item("10").Total + mCON.Item("19").Total + mCON.Item("18").Total + mCON.Item("17").Total + mCON.Item("45").Total
          d34 = d34 / Dias_Sindicato

          Dim SDI As Double = mTRA.SueldoIntegrado

          ' VARIABLES NUEVAS DEL READ

          Dim PORCENTAJE_CUOTA_FIJA_El_SBC_ As Double
          Dim PORCENTAJE_EXCEDENTE_DEL_SBC_ As Double
          Dim PORCENTAJE_DINERO_EN_ESPECI_ As Double
          Dim PORCENTAJE_gastos_medicos_por_enfermedades_profesionales As Double
          Dim PORCENTAJE_PENSIONADOS_RETIRO_VEJEZ_INVALIDEZ_Y_VIDA_ As Double
          Dim EXCEDENTE_PATRONAL_VECES_EL_SMG_ As Integer
          Dim Especi_Patro_Vece_del_S_M_G_ As Integer

          Dim rows() As DataRow
          Dim _ROW As DataRow
          ' Takes the newest rate row dated on or before the period's end. With no rows, every
          ' rate stays 0, so every component and the total come out 0.
          rows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
          If (rows.Length > 0) Then
            _ROW = rows(0)
            ' Each column maps to one rate or multiple, and DBNull gives 0. The percentage columns
            ' are divided by 100 below. The two multiple columns are assigned to Integer
            ' variables, so any fractional part is rounded.
            PORCENTAJE_CUOTA_FIJA_El_SBC_ = IIf(Not IsDBNull(_ROW("cpt")), _ROW("cpt"), 0)
            PORCENTAJE_EXCEDENTE_DEL_SBC_ = IIf(Not IsDBNull(_ROW("pdt")), _ROW("pdt"), 0)
            PORCENTAJE_DINERO_EN_ESPECI_ = IIf(Not IsDBNull(_ROW("crpt")), _ROW("crpt"), 0)
            PORCENTAJE_gastos_medicos_por_enfermedades_profesionales = IIf(Not IsDBNull(_ROW("ivt")), _ROW("ivt"), 0)
            PORCENTAJE_PENSIONADOS_RETIRO_VEJEZ_INVALIDEZ_Y_VIDA_ = IIf(Not IsDBNull(_ROW("cvt")), _ROW("cvt"), 0)
            EXCEDENTE_PATRONAL_VECES_EL_SMG_ = IIf(Not IsDBNull(_ROW("cvst")), _ROW("cvst"), 0)
            Especi_Patro_Vece_del_S_M_G_ = IIf(Not IsDBNull(_ROW("ivst")), _ROW("ivst"), 0)
          End If

          Dim CUOTA_FIJA As Double
          Dim EXCEDENTE_PATRONAL As Double
          Dim PRESTACIONES_EN_DINERO_PATRONAL As Double
          Dim GASTOS_MEDICOS_A_LOS_PENCIONADOS_PATRONAL As Double
          Dim RIESGO_TRABAJO_PATRONAL As Double

          'Cuota Fija (Patronal)
          CUOTA_FIJA = (SDI - (uma * 3)) * (PORCENTAJE_CUOTA_FIJA_El_SBC_ / 100) * LUNES
          If (CUOTA_FIJA < 0) Then
            CUOTA_FIJA = 0
          End If

          ' These two components apply their rates to the full SDI. For example, 500 * 0.7% * 14
          ' days = 49.
          EXCEDENTE_PATRONAL = (SDI * (PORCENTAJE_EXCEDENTE_DEL_SBC_ / 100)) * Jueves
          PRESTACIONES_EN_DINERO_PATRONAL = (SDI * (PORCENTAJE_DINERO_EN_ESPECI_ / 100)) * Prima_DOM

          ' The base is capped at the multiple times uma. For example, with a multiple of 25 and
          ' uma 100, an SDI of 3000 is charged on 2500, while an SDI of 2000 is charged on 2000.
          ' Prima_Vaca supplies the days for this component.
          If (mTRA.SueldoIntegrado >= (Especi_Patro_Vece_del_S_M_G_ * uma)) Then
            GASTOS_MEDICOS_A_LOS_PENCIONADOS_PATRONAL = (uma * Especi_Patro_Vece_del_S_M_G_) * (PORCENTAJE_gastos_medicos_por_enfermedades_profesionales / 100) * Prima_Vaca
          Else
            GASTOS_MEDICOS_A_LOS_PENCIONADOS_PATRONAL = (mTRA.SueldoIntegrado * (PORCENTAJE_gastos_medicos_por_enfermedades_profesionales / 100) * Prima_Vaca)
          End If
          ' Uses the same cap rule with the other multiple column and the DIAS_SINCAC day count.
          If mTRA.SueldoIntegrado >= (EXCEDENTE_PATRONAL_VECES_EL_SMG_ * uma) Then
            RIESGO_TRABAJO_PATRONAL = (uma * EXCEDENTE_PATRONAL_VECES_EL_SMG_) * (PORCENTAJE_PENSIONADOS_RETIRO_VEJEZ_INVALIDEZ_Y_VIDA_ / 100) * DIAS_SINCAC
          Else
            RIESGO_TRABAJO_PATRONAL = (mTRA.SueldoIntegrado * (PORCENTAJE_PENSIONADOS_RETIRO_VEJEZ_INVALIDEZ_Y_VIDA_ / 100) * DIAS_SINCAC)
          End If

          If CUOTA_FIJA < 0 Then CUOTA_FIJA = 0

          ' Concept 52 gets the sum of all five components. 52A gets only the two capped
          ' components.
          mCON.Item("52").Total = CUOTA_FIJA + EXCEDENTE_PATRONAL + PRESTACIONES_EN_DINERO_PATRONAL + GASTOS_MEDICOS_A_LOS_PENCIONADOS_PATRONAL + RIESGO_TRABAJO_PATRONAL
          mCON.Item("52A").Total = GASTOS_MEDICOS_A_LOS_PENCIONADOS_PATRONAL + RIESGO_TRABAJO_PATRONAL
        End If
      End If
    Catch ex As Exception
      ' After an exception, concept 52 may hold no new value or a partly written one.
      MessageBox.Show("d_52_IMSS_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' When concept 53A is captured, Cap1 becomes its total; otherwise the total is left as it is.
  ''' Exento and Gravado are always reset to 0.
  ''' </summary>
  Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim ConceptosComunes As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      If ConceptosComunes.Item("53A").Capturado Then
        ConceptosComunes.Item("53A").Total = ConceptosComunes.Item("53A").Cap1
      End If

      ConceptosComunes.Item("53A").Exento = 0
      ConceptosComunes.Item("53A").Gravado = 0

    Catch ex As Exception
      MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concepts 54 and 54A always receive the same total: Cap1 when 54 is captured, otherwise concept
  ''' 42's total. Concept 42 must therefore be computed before this method runs.
  ''' </summary>
  Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim ConceptosComunes As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      If (ConceptosComunes.Item("54").Capturado) Then
        ConceptosComunes.Item("54").Total = ConceptosComunes.Item("54").Cap1
        ConceptosComunes.Item("54A").Total = ConceptosComunes.Item("54").Cap1
      ElseIf ConceptosComunes.Item("54").Capturado Then
        ConceptosComunes.Item("54").Total = ConceptosComunes.Item("54").Cap1
        ConceptosComunes.Item("54A").Total = ConceptosComunes.Item("54").Cap1
      Else
        ConceptosComunes.Item("54").Total = ConceptosComunes.Item("42").Total
        ConceptosComunes.Item("54A").Total = ConceptosComunes.Item("42").Total

        ' A balance is copied only when mSALDOS returns an item for that code; otherwise the
        ' concept keeps its current Saldo.
        If (mSALDOS.Item("54") IsNot Nothing) Then
          ConceptosComunes.Item("54").Saldo = mSALDOS.Item("54").Saldo
        End If
        If (mSALDOS.Item("54A") IsNot Nothing) Then
          ConceptosComunes.Item("54A").Saldo = mSALDOS.Item("54A").Saldo
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' When not captured, concept 55 is computed from the worker's company and key, the period's
  ''' payroll type and key, and the totals of PERC, 51A, 52 and NOGR, plus the sum of 51, 51B and
  ''' 51C. Concept 52 must already hold its final value at that point.
  ''' </summary>
  Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
      Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mPER As CLS_PERIODO = mPERIODO
      If mCON.Item("55").Capturado Then
        mCON.Item("55").Total = mCON.Item("55").Cap1
      Else
        Dim totalImportesMates As Double
        totalImportesMates = mCON.Item("51").Total + mCON.Item("51B").Total + mCON.Item("51C").Total
        ' Loads the worker's kardex data before the calculation call below.
        mTRA.LoadKardexBasico()
        'Probamos primero con la tabla de pension
        mCON.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRA.ClaveCompania, mTRA.Clave, mPER.TipoNomina, mPER.Clave, mCON.Item("PERC").Total, totalImportesMates, mCON.Item("51A").Total, mCON.Item("52").Total, 0, 0, 0, 0, 0, 0, mCON.Item("NOGR").Total)
      End If
    Catch ex As Exception
      MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Computes concept 56 by credit type: 1 and 4 as a percentage of SDI, 2 as a fixed amount spread
  ''' over the month's days, and 3 as a multiple of the daily unit over the bimester's days. Each
  ''' result is scaled by the number of discount days. When Tipo_mov_infonavit = 1 the total is 0,
  ''' and for a credit type outside 1–4 the total is left unchanged.
  ''' </summary>
  Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim Financiamiento As Double
      Dim VecesUMA As Double
      Dim mPER As CLS_PERIODO = mPERIODO

      Dim DiasPeriodo As Double
      DiasPeriodo = System.DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)
      Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

      Dim DiasDescuento As Double

      Dim filtro As String
      Dim rows() As DataRow
      Dim Rows1() As DataRow
      Dim infNodesc As Integer

      Dim PrimaDominical As Integer

      ' Uses the same extra-day rule as d_52_Imss; here the day is added to the non-proportional
      ' discount days.
      PrimaDominical = 0
      If DiasPeriodo = 31 And _
          (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And _
          mPERIODO.IsMesFin And _
          mTRABAJADOR.CategoriaFactor = "C" And _
          gPARAMS02.PagoConfianza Then
        PrimaDominical = 1
      End If
      With mCONCEPTOS.Item("56")
        If .Capturado Then
          .Total = .Cap1
        ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
          If mTRABAJADOR.TipoCredito = 1 Or _
              mTRABAJADOR.TipoCredito = 2 Or _
              mTRABAJADOR.TipoCredito = 3 Or _
              mTRABAJADOR.TipoCredito = 4 Then
            ' Proportional mode starts from DiasCalculoInfonavit and subtracts one day for each
            ' absence row of type F, O, P, R or S and each incapacity row of type I, M or T
            ' between the credit start and the period end. For example, 30 - 2 - 1 = 27. The
            ' result never goes below 0.
            If mTRABAJADOR.InfonavitProporcional Then
              DiasDescuento = mTRABAJADOR.DiasCalculoInfonavit
              filtro = "(cve146='" & mTRA.Clave.Trim & "') and " & _
                  "(fha194>='" & Format(mTRA.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                  "fha194<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and " & _
                  "(tipo IN ('F','O','P','R','S'))"
              rows = gdtFALTAS.Select(filtro)
              infNodesc = rows.Length

              filtro = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim & "') and " & _
                  "(FECHA>='" & Format(mTRA.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                  "FECHA<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and " & _
                  "(tipo in ('I','M','T'))"
              rows = gdtINCAPACIDADES.Select(filtro)
              infNodesc = infNodesc + rows.Length

              DiasDescuento = DiasDescuento - infNodesc

              If DiasDescuento <= 0 Then
                DiasDescuento = 0
              End If

            Else
              ' Non-proportional mode counts paid day concepts for this period.
              DiasDescuento = mCONCEPTOS.Item("DNOM").Total + _
                        mCONCEPTOS.Item("DVAC").Total + _
                        mCONCEPTOS.Item("DIASC").Total + _
                        mCONCEPTOS.Item("DPEND").Total + _
                        mCONCEPTOS.Item("SEPD").Total + _
                        mCONCEPTOS.Item("DVAA").Total + _
                        mCONCEPTOS.Item("SEPVA").Total
              DiasDescuento = DiasDescuento + PrimaDominical

            End If

            ' For credits granted on or before the date in the CDate literal, the ratio of SDI to
            ' the daily unit selects a band row with Rango_inferior < ratio <= Rango_superior.
            ' ValorCredito 20, 25 or 30 then picks that band's column; any other value is used
            ' directly. If no band matches, Financiamiento stays 0, so the total is 0.
            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
              If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                VecesUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DEV_DBL As Double = (mTRABAJADOR.SueldoIntegrado) / VecesUMA

                Rows1 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & DEV_DBL & " AND Rango_superior >= " & DEV_DBL)
                If (Rows1.Length > 0) Then
                  If mTRABAJADOR.ValorCredito = 20 Then
                    Financiamiento = CDbl(Rows1(0).Item("20%"))
                  ElseIf mTRABAJADOR.ValorCredito = 25 Then
                    Financiamiento = CDbl(Rows1(0).Item("25%"))
                  ElseIf mTRABAJADOR.ValorCredito = 30 Then
                    Financiamiento = CDbl(Rows1(0).Item("30%"))
                  Else
                    Financiamiento = mTRABAJADOR.ValorCredito
                  End If
                End If
              Else
                Financiamiento = mTRABAJADOR.ValorCredito
              End If

              ' ValorCredito or the band value is treated as a percentage of SDI for each discount
              ' day. For example, 20 * (500 * 15) / 100 = 1500.
              .Total = Financiamiento * (mTRABAJADOR.SueldoIntegrado * DiasDescuento) / 100

            ElseIf mTRABAJADOR.TipoCredito = 2 Then
              ' Spreads ValorCredito across the days of the month. For example, 3000 / 30 * 15
              ' days = 1500.
              .Total = (mTRABAJADOR.ValorCredito / DiasPeriodo) * DiasDescuento
            ElseIf mTRABAJADOR.TipoCredito = 3 Then
              ' VALOR = UMI * FINANCIAMIENTO_VECES_UMI * 2 / DIAS BIMESTRE * DIAS DESCUENTO

              VecesUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
              ' For example, uma 100, ValorCredito 15, Dias_Bim 61 and 15 days give 100 * 15 * 2 /
              ' 61 * 15 ≈ 737.70. A Dias_Bim of 0 makes the division fail.
              .Total = (VecesUMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasDescuento)
            End If
          End If
        Else
          .Total = 0
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Only a captured value is applied; otherwise the existing total is kept.
  ''' </summary>
  Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("56A").Capturado Then
          .Item("56A").Total = .Item("56A").Cap1
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' When not captured, a positive fixed amount is applied first. A positive percentage then
  ''' overwrites it, so the percentage wins when both are set. If neither is positive, the total is
  ''' left unchanged.
  ''' </summary>
  Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim ConceptosComunes As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

      If ConceptosComunes.Item("58").Capturado Then
        ConceptosComunes.Item("58").Total = ConceptosComunes.Item("58").Cap1
      Else
        If gPARAMS02.CuotaSindicalMonto > 0 Then
          ConceptosComunes.Item("58").Total = gPARAMS02.CuotaSindicalMonto
        End If
        If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
          ' Days are counted as DVIG + SEPD - DAUS. The percentage parameter multiplies directly
          ' without dividing by 100, so a value of 0.02 on 15 days at 400 gives 120.
          Dim DiasCS As Double = ConceptosComunes.Item("DVIG").Total + ConceptosComunes.Item("SEPD").Total - ConceptosComunes.Item("DAUS").Total
          ConceptosComunes.Item("58").Total = (DiasCS * mTRA.SueldoDiario) * gPARAMS02.CuotaSindicalPorcentaje
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
    End Try
  End Function

  Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim ConceptosComunes As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

      ' The total is reset first, so a concept that is not captured ends at 0.
      ConceptosComunes.Item("59").Total = 0

      If ConceptosComunes.Item("59").Capturado Then
        If ConceptosComunes.Item("59").Cap1 <> 0 Then
          ConceptosComunes.Item("59").Total = ConceptosComunes.Item("59").Cap1
        ElseIf ConceptosComunes.Item("59").Cap2 <> 0 Then
          ConceptosComunes.Item("59").Total = ConceptosComunes.Item("59").Cap2 * gPARAMS02.Alimentos
        Else
          ConceptosComunes.Item("59").Total = 0
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
    End Try
  End Function

  Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim ConceptosComunes As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

      ConceptosComunes.Item("60A").Total = 0

      If ConceptosComunes.Item("60A").Capturado Then
        ConceptosComunes.Item("60A").Total = ConceptosComunes.Item("60A").Cap1
      Else
        ' Only CategoriaFactor "S" takes the union amount; every other category takes
        ' SeguroVidaConfianza.
        If mTRA.CategoriaFactor = "S" Then
          ConceptosComunes.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
        Else
          ConceptosComunes.Item("60A").Total = gPARAMS02.SeguroVidaConfianza
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
    End Try
  End Function

  Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
      Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      If mCON.Item("61").Capturado Then
        ' Cap1 is read as a number of days at SueldoDiario, so 3 days at 400 gives 1200. Cap2 is
        ' used as a direct amount only when Cap1 is 0. When the concept is not captured, its total
        ' is left unchanged.
        If mCON.Item("61").Cap1 <> 0 Then
          mCON.Item("61").Total = mTRA.SueldoDiario * mCON.Item("61").Cap1
        ElseIf mCON.Item("61").Cap2 <> 0 Then
          mCON.Item("61").Total = mCON.Item("61").Cap2
        Else
          mCON.Item("61").Total = 0
        End If
      End If
    Catch ex As Exception
      MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Only a captured value is applied; otherwise the existing total is kept.
  ''' </summary>
  Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("63").Capturado Then
          .Item("63").Total = .Item("63").Cap1
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Only a captured value is applied; otherwise the existing total is kept.
  ''' </summary>
  Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("65").Capturado Then
          .Item("65").Total = .Item("65").Cap1
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Concept 66 is charged only while concept 56 is nonzero, so d_56_CreditoInfonavit must run
  ''' first.
  ''' </summary>
  Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mPER As CLS_PERIODO = mPERIODO
      Dim ConceptosComunes As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES
      If ConceptosComunes.Item("56").Total <> 0 Then
        If ConceptosComunes.Item("66").Capturado Then
          ConceptosComunes.Item("66").Total = ConceptosComunes.Item("66").Cap1
        Else
          ' Spreads the policy amount over the periods of the bimester and trues up in the
          ' bimester's last period. For example, with a policy of 30 and 4 periods, each period
          ' charges 7.5, and the last period charges 30 minus the accumulated amount. Once the
          ' accumulated amount reaches the policy, the charge is 0.
          If mANU.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
            If mPER.IsBimestreFin Then
              ConceptosComunes.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANU.Item("66").AcumuladoBimestral
            Else
              ConceptosComunes.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPER.PeriodosBimestre
            End If
          Else
            ConceptosComunes.Item("66").Total = 0
          End If
        End If
      Else
        ConceptosComunes.Item("66").Total = 0
      End If
    Catch ex As Exception
      MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Only a captured value is applied; otherwise the existing total is kept.
  ''' </summary>
  Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("68").Capturado Then
          .Item("68").Total = .Item("68").Cap1
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
    End Try
  End Function

End Class
