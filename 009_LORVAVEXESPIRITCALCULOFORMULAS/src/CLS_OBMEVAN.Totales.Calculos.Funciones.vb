' Payroll calculation routines for one worker and one period that read and write totals in a
' concept collection keyed by concept code, so each routine depends on the totals that earlier
' routines left there. Some routines fill incapacity days, a foreign-currency salary split and an
' overpay amount, while the fnAplica routines resolve percepción (P), concepto (C) and deducción
' (D) entries from their captured Cap1, Cap2 or Cap3 values and reset their exempt and taxable
' parts. fnREGLAMENTO_IMPUESTOS adds a concept's taxable amount into one of three accumulator
' totals, and fnUltimoAniversario finds the most recent hiring anniversary. Each routine except
' fnUltimoAniversario catches its own exceptions and shows a message box, so a failure leaves the
' collection holding whatever was written before it and lets the run continue.
Imports Procnasa.Lib.Fechas

Partial Public Class CLS_OBMEVAN
  Implements I_FORMULARIO

#Region "NO CALCULADO DURANTE EL PERIODO"

  'SE USA ESTE NO CALCULO PARA LOS TRABAJADORES QUE ESTAN INCAPACITADOS DURANTE EL PERIODO
  Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
      mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

      ' The payment type is trimmed and upper-cased, so "tarjeta " also matches; card and cheque
      ' payments zero CHEQ, and any other type zeroes TOTA instead.
      If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        mCONCEPTOS("CHEQ").Total = 0
      Else
        mCONCEPTOS("TOTA").Total = 0
      End If

    Catch ex As Exception
      MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
    End Try
  End Function
#End Region

  Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mPERIODO
        With mCONCEPTOS
          Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
          Dim SD = mCONCEPTOS("50").Total            'saldo
          Dim nADD As Double = 0          'ADICIONALES E INCAPACIDADES
          Dim dvig As Double = 0          'DIAS DEL VIGOR
          Dim SEPD As Double = 0          'SEPTIMO DIAS
          Dim FIPD As Double = 0          'FONACOT IMPORTE DEL PERIODO

          ' The block runs when any of the three 01A captures is nonzero, but Total is only set
          ' from Cap1 (converted with the exchange rate) or Cap3 (taken as is); with only Cap2
          ' set, FIPD stays 0.
          If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then
            'TOMA EL SUELDO NORMAL
            'Calcula la base para el FONACOT
            If mCONCEPTOS("01A").Cap1 <> 0 Then
              ' Example: Cap1 = 100 and TipoCambio = 20 give Total 2000 and FIPD 1000, half of the
              ' converted amount.
              mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
              FIPD = mCONCEPTOS("01A").Total / 2
            ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
              mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
              FIPD = mCONCEPTOS("01A").Total / 2
            End If

            'AGREGA EL SUELDO DIFERENCIAL
            If mCONCEPTOS("61").Cap1 <> 0 Then
              mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
            ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
              mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
            ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
              mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
            Else
              ' When 61 has no capture, it is derived as FIPD minus the 65A total (1000 - 200 =
              ' 800 in the example), then saved as Cap1, flagged as captured and stored as an
              ' incidence under the worker's key.
              mCONCEPTOS("61").Total = FIPD - mCONCEPTOS("65A").Total
              mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
              mCONCEPTOS("61").Capturado = True

              mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
            End If

            If mCONCEPTOS("50").Cap1 <> 0 Then
              ' A captured 50 amount has the CHEQ total subtracted and written back into Cap1
              ' before it becomes the total and is stored as an incidence.
              mCONCEPTOS("50").Cap1 = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
              mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
              mCONCEPTOS("50").Capturado = True

              mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
            ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
              mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
            ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
              mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3

            Else
              ' With no capture, 50 becomes the 61 total minus CHEQ, e.g. 800 - 300 = 500, and is
              ' recorded like a capture.
              mCONCEPTOS("50").Cap1 = (mCONCEPTOS("61").Total) - mCONCEPTOS("CHEQ").Total
              mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
              mCONCEPTOS("50").Capturado = True

              mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
            End If
          End If
        End With
      End With

    Catch ex As Exception
      MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
    End Try
  End Function

  Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Dim C As CLS_CONCEPTO

    Try
      For Each C In mCONCEPTOS
        ' InStr returns the 1-based position of the concept key inside the configured IETU list,
        ' and any nonzero position counts as a match.
        If InStr(gPARAMS02.ConceptosIETU, C.Clave.Trim) Then '<<---- IETU<028>

        End If
      Next

    Catch ex As Exception
      MessageBox.Show("c_IETU() : " + ex.Message)
    End Try
  End Function

  Function c_SOBRESUELDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          Dim DR1 As System.Data.DataTable
          Dim NBH As Double = 0
          Dim TinP = 0
          Dim SemanaLab = 7
          '======== Dias por Incidencia Vigor y Sept
          DR1 = CLS_CALCULO.AfectaRemanenteExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, 0, "T")
          ' The sobresueldo is only written when the query returns at least one row; a null
          ' REMANENTE leaves NBH at 0, so the amount becomes 0.
          If Not DR1 Is Nothing Then
            If DR1.Rows.Count > 0 Then
              If Not IsDBNull(DR1.Rows(0).Item("REMANENTE")) Then
                NBH = CType(DR1.Rows(0).Item("REMANENTE"), Double)
              End If

              ' Paid days are vigor days plus seventh days minus absences. Example: REMANENTE 700,
              ' DVIG 6, SEPD 1, DAUS 2 give 5 days and 700 / 7 * 5 = 500.
              Dim DiasPago As Double = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total) - mCONCEPTOS("DAUS").Total
              mCONCEPTOS("SOBRE").Cap1 = ((NBH / SemanaLab) * DiasPago)
              mCONCEPTOS("SOBRE").Total = mCONCEPTOS("SOBRE").Cap1
            End If
          End If
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_SOBRESUELDO() : " + ex.Message)
    End Try
  End Function

  Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
    Dim C As CLS_CONCEPTO
    Try
      For Each C In mCONCEPTOS
        ' Only percepciones whose Total is still 0 are touched, so totals computed by earlier
        ' routines are kept.
        If C.TipoConcepto.Trim.ToUpper = "P" And C.Total = 0 Then 'Concepto de Percepcion???....
          If C.Capturado Then
            ' The first nonzero capture wins in the order Cap1, Cap2, Cap3.
            If C.Cap1 <> 0 Then : C.Total = C.Cap1
            ElseIf C.Cap2 <> 0 Then : C.Total = C.Cap2
            ElseIf C.Cap3 <> 0 Then : C.Total = C.Cap3
            Else : C.Total = 0
            End If
          End If
          ' Exempt is always reset here, and the whole total counts as taxable only for the NORMAL
          ' class.
          C.Exento = 0
          C.Gravado = IIf(C.ClaseCon = "NORMAL", C.Total, 0)
        End If
      Next

    Catch ex As Exception
      MessageBox.Show("fnAplicaPercepciones : " + ex.Message)

    End Try
  End Sub

  Protected Sub fnAplicaConceptos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
    Dim C As CLS_CONCEPTO
    Try
      For Each C In mCONCEPTOS
        ' Only captured C concepts with a zero total are resolved, and their exempt and taxable
        ' parts are both set to 0.
        If C.TipoConcepto.Trim.ToUpper = "C" And C.Total = 0 And C.Capturado = True Then
          If C.Capturado Then
            If C.Cap1 <> 0 Then : C.Total = C.Cap1
            ElseIf C.Cap2 <> 0 Then : C.Total = C.Cap2
            ElseIf C.Cap3 <> 0 Then : C.Total = C.Cap3
            Else : C.Total = 0
            End If
          End If
          C.Exento = 0
          C.Gravado = 0  'No se gravan los conceptos tipo "C"????...
        End If
      Next

    Catch ex As Exception
      MessageBox.Show("fnAplicaConceptos : " + ex.Message)

    End Try
  End Sub

  Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTO
        ' Reglamento 80, 86 and 79 add the taxable part (Total minus Exento) to PGR1, PGR2 and
        ' PGR3; other values add nothing, and each call adds again, so a concept passed twice
        ' counts twice.
        Select Case .Reglamento
          Case 80 : mCONCEPTOS("PGR1").Total += .Total - .Exento
          Case 86 : mCONCEPTOS("PGR2").Total += .Total - .Exento
          Case 79 : mCONCEPTOS("PGR3").Total += .Total - .Exento
        End Select
      End With

    Catch ex As Exception
      MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)

    End Try
  End Sub

  Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
    Dim C As CLS_CONCEPTO
    Try
      For Each C In mCONCEPTOS
        ' Every D concept is processed whatever its current total; a captured value overrides it,
        ' and otherwise the balance routine runs only when AplicaSaldos is on and the concept
        ' keeps a balance.
        If C.TipoConcepto.Trim.ToUpper = "D" Then
          If C.Capturado Then
            If C.Cap1 <> 0 Then : C.Total = C.Cap1
            ElseIf C.Cap2 <> 0 Then : C.Total = C.Cap2
            ElseIf C.Cap3 <> 0 Then : C.Total = C.Cap3
            Else : C.Total = 0
            End If
          Else
            'Calcula los saldos===========================================
            If AplicaSaldos Then
              If C.IsManejaSaldo Then Call fnCALCULaSALDoCONCEPTo(C, mSALDOS, Operacion)
            End If
          End If
          C.Exento = 0
          C.Gravado = 0
        End If
      Next

    Catch ex As Exception
      MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)

    End Try
  End Sub

#Region ";):FECHAS"
  Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
    Dim FechaConvertida As String
    Dim Fecha As Date
    Dim intMes = FechaIngreso.Month
    Dim intDia = FechaIngreso.Day
    Dim anioBisiesto As Boolean


    ' A 29 February hire date becomes 28 February in non-leap years, so the built date always
    ' exists.
    If intMes = 2 And intDia = 29 Then

      anioBisiesto = (Date.IsLeapYear(Date.Now.Year))
      If anioBisiesto = False Then
        FechaConvertida = CStr(intDia - 1) + "/" +
               CStr(intMes) + "/" +
               Date.Now.Year.ToString
      Else
        FechaConvertida = CStr(intDia) + "/" +
               CStr(intMes) + "/" +
               Date.Now.Year.ToString
      End If
    Else
      ' The date is built as a day/month/year string and read back with Convert.ToDateTime, which
      ' parses it under the current culture.
      FechaConvertida = CStr(intDia) + "/" +
             CStr(intMes) + "/" +
             Date.Now.Year.ToString
    End If

    'Calculamos su última antigüedad laboral o último "aniversario" en la empresa...
    Dim FechaAlta = Convert.ToDateTime(FechaConvertida)
    ' DateDiff counts day boundaries from the anniversary to now, so it is positive only once this
    ' year's anniversary has passed.
    Dim dias As Integer = DateDiff(DateInterval.Day, FechaAlta, Date.Now)

    If dias > 0 Then
      'Dentro de sus ultimos doce meses de labores en esta empresa...
      Fecha = FechaAlta
    Else
      ' On the anniversary day itself, or before it, the previous year's anniversary is used.
      ' Example: a 29/2/2016 hire checked on 10/1/2023 gives 28/2/2022.
      If intMes = 2 And intDia = 29 Then

        anioBisiesto = (Date.IsLeapYear(Date.Now.Year - 1))
        If anioBisiesto = False Then
          FechaConvertida = CStr(intDia - 1) + "/" +
                 CStr(intMes) + "/" +
                 CStr(Date.Now.Year - 1)
        Else
          FechaConvertida = CStr(intDia) + "/" +
                CStr(intMes) + "/" +
                CStr(Date.Now.Year - 1)
        End If
      Else
        FechaConvertida = CStr(intDia) + "/" +
            CStr(intMes) + "/" +
            CStr(Date.Now.Year - 1)
      End If

      Fecha = Convert.ToDateTime(FechaConvertida)
    End If
    Return Fecha
  End Function
#End Region

End Class
