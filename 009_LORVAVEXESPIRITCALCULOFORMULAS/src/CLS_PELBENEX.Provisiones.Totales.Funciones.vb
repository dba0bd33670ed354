' Payroll formula routines that read and write the totals of a concept collection keyed by concept
' code, so each result depends on the entries written before it. Pay totals come in order: PERC
' and DEDU feed the net-pay split into CHEQ, TARJ or TOTA, and EXEN feeds EXDED and EXNDE. The
' protected helpers fill perception and deduction totals from captured values and add taxable
' amounts into PGR1 to PGR3. Every c_ function and helper catches its own exception and shows it
' in a message box, so a failed step keeps whatever it had already written. fnUltimoAniversario
' derives the most recent hire anniversary from the system clock.
Imports System.Math
Imports SC_INTERFASES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TABLAS
Partial Public Class CLS_PELBENEX : Implements I_FORMULARIO
#Region "PERCEPCIONES"
  ''' <summary>
  ''' Provisions the vacation premium from the integration table row matching the worker type and
  ''' seniority. Example: 12 vacation days, DNOM+DPEND+SEPD of 15 days, daily salary 300 and premium
  ''' 25 give (12/365)*15*300*0.25, about 36.99.
  ''' </summary>
  Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim CONCEPTOS = mCONCEPTOS
      ' DateDiff with "yyyy" counts calendar-year boundaries crossed, not completed years, so a
      ' hire late in one year with a period ending early the next gives 1, and ANTIGUEDAD becomes
      ' 2.
      Dim ANTIGUEDAD As Integer = DateDiff("yyyy", mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
      ' Single quotes in the worker type are doubled so the DataTable filter stays valid, and
      ' seniority is compared as quoted text.
      Dim RENGLONES() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & ANTIGUEDAD & "'")
      Dim DIAS_VACACIONES As Integer = 0
      Dim PORC_PROVISION_PRIMA_VAC As Double = 0
      Dim PROPV As Double = 0
      If RENGLONES.Length > 0 Then
        DIAS_VACACIONES = RENGLONES(0).Item("dias_vacaciones")
        PORC_PROVISION_PRIMA_VAC = RENGLONES(0).Item("porcentaje_prima")
        PROPV = ((DIAS_VACACIONES / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("SEPD").Total) * mTRABAJADOR.SueldoDiario) * (PORC_PROVISION_PRIMA_VAC / 100)
      End If
      ' Always written, so with no matching table row PROPV is reset to 0 instead of keeping an
      ' earlier value.
      CONCEPTOS("PROPV").Total = PROPV
    Catch EX As Exception
      MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " + EX.Message)
    End Try
  End Function
  ''' <summary>
  ''' SAR provision is 2% of the integrated salary over paid days less absences. Example:
  ''' SueldoIntegrado 400, 15 summed days and 1 absence give 400*14*0.02 = 112.
  ''' </summary>
  Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim CONCEPTOS = mCONCEPTOS
      ' Assigning to Integer rounds a fractional absence total to the nearest whole number, ties
      ' to even.
      Dim DAUS As Integer = CONCEPTOS("DAUS").Total
      Dim DIAS_SAR As Double = CONCEPTOS("DNOM").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DIASZ").Total
      Dim SAR As Double = mTRABAJADOR.SueldoIntegrado * (DIAS_SAR - DAUS) * 0.02
      CONCEPTOS("SAR").Total = SAR
    Catch EX As Exception
      MessageBox.Show("c_SAR_PROVISION_SAR_ : " + EX.Message)
    End Try
  End Function
#End Region
#Region "DEDUCCIONES"
  ''' <summary>
  ''' PERC sums only perceptions flagged Totaliza, while NOGR sums every perception of class AJUSTE
  ''' whether or not it totals.
  ''' </summary>
  Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim Concepto As CLS_CONCEPTO
      ' Both totals are reset first because the loop accumulates with +=; without this a second
      ' run would double them.
      mCONCEPTOS("PERC").Total = 0
      mCONCEPTOS("NOGR").Total = 0
      ' 02-JUL-07
      For Each Concepto In mCONCEPTOS
        ' VB And evaluates both sides, and the type is matched case-sensitively after trimming.
        If Concepto.TipoConcepto.Trim = "P" And Concepto.Totaliza Then
          mCONCEPTOS("PERC").Total += Concepto.Total
        End If
        If Concepto.TipoConcepto.Trim() = "P" And Concepto.ClaseCon.Trim() = "AJUSTE" Then
          mCONCEPTOS("NOGR").Total += Concepto.Total
        End If
      Next
    Catch EX As Exception
      MessageBox.Show("c_PERC_PERCEPCIONES_ : " + EX.Message)
    End Try
  End Function
  ''' <summary>
  ''' DEDU is rebuilt from zero as the sum of every deduction flagged Totaliza.
  ''' </summary>
  Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim Concepto As CLS_CONCEPTO
      mCONCEPTOS("DEDU").Total = 0
      For Each Concepto In mCONCEPTOS
        If Concepto.TipoConcepto.Trim = "D" And Concepto.Totaliza Then
          mCONCEPTOS("DEDU").Total += Concepto.Total
        End If
      Next
    Catch EX As Exception
      MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + EX.Message)
    End Try
  End Function
  ''' <summary>
  ''' Net pay PERC minus DEDU goes to exactly one of TARJ, CHEQ or TOTA according to the
  ''' case-insensitive pay type, so PERC and DEDU must already be calculated.
  ''' </summary>
  Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim CONCEPTOS = mCONCEPTOS
      Dim TOT As Double = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
      ' All three are cleared first, so a worker whose pay type matches none of the branches ends
      ' with all three at 0.
      CONCEPTOS("CHEQ").Total = 0
      CONCEPTOS("TOTA").Total = 0
      CONCEPTOS("TARJ").Total = 0
      If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
        CONCEPTOS("TARJ").Total = TOT
      ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        CONCEPTOS("CHEQ").Total = TOT
      ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
        CONCEPTOS("TOTA").Total = TOT
      End If
    Catch EX As Exception
      MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + EX.Message)
    End Try
  End Function
  ''' <summary>
  ''' Same split as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling when deductions exist.
  ''' </summary>
  Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim CONCEPTOS = mCONCEPTOS : Dim Trabajador = mTRABAJADOR : Dim Periodo = mPERIODO
      Dim TOT As Double = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
      ' The overdraft record and SGIRO are only touched when DEDU is nonzero; otherwise SGIRO
      ' keeps its previous value.
      If Not CONCEPTOS("DEDU").Total = 0 Then
        CLS_CONCEPTO.CreaSobreGiro(Trabajador.Clave.Trim(), Periodo.SecuenciaActual, TOT, Periodo.Clave.Trim())
        If TOT < 0 Then
          ' Negative net becomes a positive overdraft. Example: PERC 1000 and DEDU 1200 give TOT
          ' -200 and SGIRO 200, while the pay concept below still receives -200.
          Dim SOBREGIRO As Double = TOT * -1
          CONCEPTOS("SGIRO").Total = SOBREGIRO
        Else
          CONCEPTOS("SGIRO").Total = 0
        End If
      End If
      CONCEPTOS("CHEQ").Total = 0
      CONCEPTOS("TOTA").Total = 0
      CONCEPTOS("TARJ").Total = 0
      If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
        CONCEPTOS("TARJ").Total = TOT
      ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        CONCEPTOS("CHEQ").Total = TOT
      ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
        CONCEPTOS("TOTA").Total = TOT
      End If
    Catch EX As Exception
      MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + EX.Message)
    End Try
  End Function
  ''' <summary>
  ''' For card or cheque workers CHEQ1 is PERC less concepts 51, 59, 65 and REDO; for other pay
  ''' types CHEQ1 is left unchanged.
  ''' </summary>
  Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        With mCONCEPTOS
          .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
        End With
      End If
    Catch EX As Exception
      MessageBox.Show("c_CHEQ1_ : " + EX.Message)
    End Try
  End Function
  ''' <summary>
  ''' Only cash workers get TOTA set to PERC minus DEDU; for others TOTA is not touched.
  ''' </summary>
  Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
        With mCONCEPTOS
          .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
        End With
      End If
    Catch EX As Exception
      MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + EX.Message)
    End Try
  End Function
#End Region
#Region "EXENTOS"
  ''' <summary>
  ''' EXEN is the sum of Exento over perceptions with a nonzero total.
  ''' </summary>
  Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim EXENTOS As Double
    Try
      Dim CONCEPTO As CLS_CONCEPTO
      EXENTOS = 0
      For Each CONCEPTO In mCONCEPTOS
        If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0 Then
          EXENTOS += CONCEPTO.Exento
        End If
      Next
      ' Written only after the loop finishes, so an exception inside it leaves EXEN unchanged.
      mCONCEPTOS("EXEN").Total = EXENTOS
    Catch EX As Exception
      MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + EX.Message)
    End Try
  End Function
  ''' <summary>
  ''' Splits EXEN by the subsidy factor percentage, so EXEN must be calculated first. Example:
  ''' factor 40 and EXEN 1000 give EXDED 400 and EXNDE 600.
  ''' </summary>
  Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' 02-JUL-07
        If gPARAMS02.FactorSubcidio <> 0 Then
          Dim FACTOR_SUBSIDIO As Double = gPARAMS02.FactorSubcidio / 100
          Dim XEXDED As Double = .Item("EXEN").Total * FACTOR_SUBSIDIO
          Dim xEXNDE As Double = .Item("EXEN").Total - (XEXDED)
          .Item("EXDED").Total = XEXDED
          .Item("EXNDE").Total = xEXNDE
        End If
      End With
    Catch EX As Exception
      MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + EX.Message)
    End Try
  End Function
#End Region
  ''' <summary>
  ''' Delegates with the same arguments; any exception is reported under this function's name.
  ''' </summary>
  Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    Catch EX As Exception
      MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + EX.Message)
    End Try
  End Function
#Region "2% SOBRE LA NOMINA"
  ''' <summary>
  ''' Builds the payroll tax (2%SN), its base (B2%N) and the IETU base (BIETU) in a single pass over
  ''' all concepts.
  ''' </summary>
  Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim TEMPORAL As String
      Dim Concepto As CLS_CONCEPTO
      ' The three totals accumulate in the loop, so they are zeroed first.
      mCONCEPTOS("2%SN").Total = 0
      mCONCEPTOS("B2%N").Total = 0
      mCONCEPTOS("BIETU").Total = 0
      For Each Concepto In mCONCEPTOS
        ' The key is looked up between commas as a whole list entry, so "1," does not match "51,".
        ' Every key in Conceptos2pSn must be followed by a comma.
        TEMPORAL = Concepto.Clave.Trim + ","
        'SE AGREGA Concepto.Totaliza. 06 JUN 07
        If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & TEMPORAL) And Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 And Concepto.Totaliza() Then
          ' InStr returns a position, and a nonzero position combined with And counts as true. The
          ' rate parameter is multiplied directly, with no division by 100, unlike FactorSubcidio.
          mCONCEPTOS("2%SN").Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
          mCONCEPTOS("B2%N").Total += Concepto.Total
        End If
        '|-- ASIGNAA TOTAL SOBRE BASE DE IETU
        If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then
          mCONCEPTOS("BIETU").Total += Concepto.Total
        End If
      Next
    Catch EX As Exception
      MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + EX.Message)
    End Try
  End Function
#End Region

#Region "NUEVOS"
  ''' <summary>
  ''' Copies the worker's incapacity, vacation and absence days into DINCAP, DVAC and DAUS, which
  ''' c_SAR_PROVISION_SAR_ reads, then zeroes CHEQ for card or cheque workers and TOTA for every
  ''' other pay type.
  ''' </summary>
  Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      '' SE ASIGNAN VARIABLES ESPEJO por incapacitado
      mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
      mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
      mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
      If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        mCONCEPTOS("CHEQ").Total = 0
      Else
        mCONCEPTOS("TOTA").Total = 0
      End If
    Catch EX As Exception
      MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + EX.Message)
    End Try
  End Function
  ''' <summary>
  ''' Runs only when 01A has some captured value; it then derives 01A, 61 and 50 in that order, each
  ''' depending on the one before.
  ''' </summary>
  Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim Periodo = mPERIODO : Dim CONCEPTOS = mCONCEPTOS
      Dim DIAS_MES As Integer = System.DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
      Dim DIAS As Double = CONCEPTOS("50").Total
      Dim IMPORTE As Double = 0
      If (CONCEPTOS("01A").Cap1 <> 0 Or CONCEPTOS("01A").Cap2 <> 0 Or CONCEPTOS("01A").Cap3 <> 0) Then
        ' Cap1 is an amount in foreign currency converted at TipoCambio, while Cap2 or Cap3 is used as it
        ' is. Example: Cap1 500 at 20 gives 10000, and IMPORTE is 5000.
        If CONCEPTOS("01A").Cap1 <> 0 Then
          CONCEPTOS("01A").Total = CONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
          IMPORTE = CONCEPTOS("01A").Total / 2
        ElseIf CONCEPTOS("01A").Cap2 <> 0 Then
          CONCEPTOS("01A").Total = CONCEPTOS("01A").Cap2
          IMPORTE = CONCEPTOS("01A").Total / 2
        ElseIf CONCEPTOS("01A").Cap3 <> 0 Then
          CONCEPTOS("01A").Total = CONCEPTOS("01A").Cap3
          IMPORTE = CONCEPTOS("01A").Total / 2
        End If
        ' A captured value in 61 wins. Otherwise 61 is half of 01A less 65A, e.g. 5000 - 800 =
        ' 4200.
        If CONCEPTOS("61").Cap1 <> 0 Then
          CONCEPTOS("61").Total = CONCEPTOS("61").Cap1
        ElseIf CONCEPTOS("61").Cap2 <> 0 Then
          CONCEPTOS("61").Total = CONCEPTOS("61").Cap2
        ElseIf CONCEPTOS("61").Cap3 <> 0 Then
          CONCEPTOS("61").Total = CONCEPTOS("61").Cap3
        Else
          CONCEPTOS("61").Total = IMPORTE - CONCEPTOS("65A").Total
          ' The derived amount is stored back as a capture and recorded as an incidence, so a
          ' later run takes the Cap1 branch and keeps it.
          CONCEPTOS("61").Cap1 = CONCEPTOS("61").Total
          CONCEPTOS("61").Capturado() = True
          CONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
        End If
        If CONCEPTOS("50").Cap1 <> 0 Then

          ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
          CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
          CONCEPTOS("50").Capturado() = True
          CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
        ElseIf CONCEPTOS("50").Cap2 <> 0 Then
          CONCEPTOS("50").Total = CONCEPTOS("50").Cap2
        ElseIf CONCEPTOS("50").Cap3 <> 0 Then
          CONCEPTOS("50").Total = CONCEPTOS("50").Cap3
        Else
          ' 50 is 61 less CHEQ, so CHEQ must already hold its value. Example: 4200 - 3000 = 1200,
          ' which is then stored as a capture like 61.
          CONCEPTOS("50").Cap1 = CONCEPTOS("61").Total - CONCEPTOS("CHEQ").Total
          CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
          CONCEPTOS("50").Capturado() = True
          CONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
        End If

      End If
    Catch EX As Exception
      MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + EX.Message)
    End Try
  End Function
  '|-------------------------------------------------------------------------------------------------------- ONLY IETU 
  Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim CONCEPTO As CLS_CONCEPTO
      For Each CONCEPTO In mCONCEPTOS
        Dim TXT As String = ""
        If InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim()) Then
        End If
      Next
    Catch EX As Exception
      MessageBox.Show("c_IETU() : " + EX.Message)
    End Try
  End Function
#End Region

#Region "METODOS AGREGADOS y mandados a MOD_FUNCIONES"
  ''' <summary>
  ''' Handles only perceptions whose Total is still 0, so perceptions already calculated keep their
  ''' Total, Exento and Gravado.
  ''' </summary>
  Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
    Dim CONCEPTO As CLS_CONCEPTO
    Try
      ''----------------------------------------------------------------------------------------- CALCULO DE PERCEPCIONES --
      For Each CONCEPTO In mCONCEPTOS
        If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then
          ' A captured perception takes its first nonzero capture, in the order Cap1, Cap2, Cap3;
          ' an uncaptured one stays at 0.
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
          CONCEPTO.Exento = 0
          ' Exento is reset, and the whole total is taxable only for class NORMAL; here ClaseCon
          ' is compared without trimming.
          CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)
        End If
      Next
    Catch EX As Exception : MessageBox.Show("fnAplicaPercepciones : " + EX.Message) : End Try
  End Sub
  ''' <summary>
  ''' Adds the taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 by the concept's rule; other
  ''' rules add nothing. The totals grow with each call, so a concept passed twice counts twice.
  ''' </summary>
  Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Select Case mCONCEPTO.Reglamento
        Case ENUM_REGLAMENTO_ISPT.ART_80 : mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
        Case ENUM_REGLAMENTO_ISPT.ART_86 : mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
        Case ENUM_REGLAMENTO_ISPT.ART_79A : mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
        Case Else
      End Select
    Catch EX As Exception : MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + EX.Message) : End Try
  End Sub
  ''' <summary>
  ''' Handles every deduction whatever its current Total: a captured value wins, otherwise
  ''' balance-tracked deductions are recalculated by fnCALCULaSALDoCONCEPTo only when AplicaSaldos
  ''' is True.
  ''' </summary>
  Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
    Dim CONCEPTO As CLS_CONCEPTO
    Try

      '' ---------------------------------------------------------------------------- CALCULO DE DEDUCCIONES SIN PRESTAMOS --
      ''                                                                               ya validados en la versin anterior
      For Each CONCEPTO In mCONCEPTOS
        If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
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
            If AplicaSaldos AndAlso CONCEPTO.IsManejaSaldo Then
              MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
            End If
          End If
          ' Deductions never carry exempt or taxable amounts, so both are always cleared.
          CONCEPTO.Exento = 0
          CONCEPTO.Gravado = 0
        End If
      Next
    Catch EX As Exception : MessageBox.Show("fnAplicaSaldoSyDeducciones : " + EX.Message) : End Try
  End Sub

  ''' <summary>
  ''' Builds this year's anniversary as day/month/year text and returns it if it is already past;
  ''' otherwise it returns last year's. The result depends on the system clock, not on any period.
  ''' </summary>
  Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As Date
    Dim MES As Integer = FechaIngreso.Month
    Dim DIA As Integer = FechaIngreso.Day
    Dim FEC_ANIVERSARIO As Date
    Dim TOT As String

    ' A 29 February hire maps to 28 February in a non-leap year; arithmetic binds tighter than &,
    ' so DIA - 1 gives 28.
    If MES = 2 And DIA = 29 Then
      If Not System.DateTime.IsLeapYear(Date.Now.Year) Then
        TOT = DIA - 1 & "/" & MES & "/" & Date.Now.Year.ToString()
      Else
        TOT = DIA & "/" & MES & "/" & Date.Now.Year.ToString()
      End If
    Else
      TOT = DIA & "/" & MES & "/" & Date.Now.Year.ToString()
    End If
    ' Convert.ToDateTime parses with the current culture, so the day-first text is read correctly
    ' only where that culture puts the day first.
    FEC_ANIVERSARIO = Convert.ToDateTime(TOT)
    Dim DIAS_RESTANTES As Integer = DateDiff(DateInterval.Day, FEC_ANIVERSARIO, Date.Now)
    If DIAS_RESTANTES > 0 Then 'es posterior
      Return FEC_ANIVERSARIO
    Else
      ' Same leap-year handling for the previous year, where Year - 1 is also computed before
      ' concatenation.
      If MES = 2 And DIA = 29 Then
        If Not System.DateTime.IsLeapYear(Date.Now.Year - 1) Then
          TOT = DIA - 1 & "/" & MES & "/" & Date.Now.Year - 1
        Else
          TOT = DIA & "/" & MES & "/" & Date.Now.Year - 1
        End If
      Else
        TOT = DIA & "/" & MES & "/" & Date.Now.Year - 1
      End If
      FEC_ANIVERSARIO = Convert.ToDateTime(TOT)
      Return FEC_ANIVERSARIO
    End If
  End Function
#End Region
End Class
