' Payroll totals are computed by writing results into keyed items of a concept collection, such as
' "TOTA", "EXEN" and "PGR1". The c_ functions all take a worker, a period and the collection, and
' each reports its errors in a message box instead of raising them. Some depend on one another:
' c_EXEN_DEDUCIBLE_ splits the "EXEN" total that c_EXEN_EXENTOS_NOMINA_ sums.
' c_PGR1_PERCEPCION_GRAVADA_ overwrites the same buckets that fnREGLAMENTO_IMPUESTOS adds into.
' fnAplicaSaldoSyDeducciones zeroes Exento and Gravado on deductions, so deductions add nothing to
' those sums.
Partial Public Class CLS_CRYSTAL : Implements I_FORMULARIO

  ''' <summary>
  ''' Only cash-paid workers get "TOTA" set, as perceptions minus deductions; for example, PERC 1000
  ''' and DEDU 250 give 750. For every other payment type "TOTA" keeps its earlier value.
  ''' </summary>
  Public Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
          .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
    End Try
  End Function

  Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTO As CLS_CONCEPTO
      Dim mEXEN As Double = 0

      ' The loop covers every concept in the collection. The sum then replaces "EXEN" rather than
      ' adding to it.
      For Each mCONCEPTO In mCONCEPTOS
        With mCONCEPTO
          mEXEN += .Exento
        End With
      Next
      mCONCEPTOS.Item("EXEN").Total = mEXEN

    Catch ex As Exception
      MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' A nonzero FactorSubcidio counts as True and is read as a percentage. For example, EXEN 2000 at
  ''' factor 30 gives EXDED 600 and EXNDE 1400. With a zero factor, both items keep their earlier
  ''' values.
  ''' </summary>
  Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If gPARAMS02.FactorSubcidio Then
          Dim mFACTOR_DE_SUBSIDIO As Double = gPARAMS02.FactorSubcidio / 100
          Dim mPORCENTAJE_DEDUCIBLE As Double = .Item("EXEN").Total * mFACTOR_DE_SUBSIDIO
          Dim mPORCENTAJE_NO_DEDUCIBLE = .Item("EXEN").Total - mPORCENTAJE_DEDUCIBLE
          .Item("EXDED").Total = mPORCENTAJE_DEDUCIBLE
          .Item("EXNDE").Total = mPORCENTAJE_NO_DEDUCIBLE
        End If
      End With

    Catch ex As Exception
      MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
    End Try
  End Function

  Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTO As CLS_CONCEPTO
      Dim mPGr1 As Double = 0
      Dim mPGr2 As Double = 0
      Dim mPGr3 As Double = 0

      ' Gravado is grouped by Reglamento code: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3, and
      ' other codes are ignored. Each bucket is then overwritten, so earlier accumulations are
      ' lost.
      For Each mCONCEPTO In mCONCEPTOS
        With mCONCEPTO
          Select Case .Reglamento
            Case 80
              mPGr1 += .Gravado
            Case 86
              mPGr2 += .Gravado
            Case 79
              mPGr3 += .Gravado
          End Select
        End With
      Next

      mCONCEPTOS.Item("PGR1").Total = mPGr1
      mCONCEPTOS.Item("PGR2").Total = mPGr2
      mCONCEPTOS.Item("PGR3").Total = mPGr3
    Catch ex As Exception
      MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
    End Try
  End Function

  Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTO As CLS_CONCEPTO

      ' These three totals are only ever added to in the loop below, so they are zeroed first to
      ' keep a repeated call from doubling them.
      mCONCEPTOS.Item("2%SN").Total = 0
      mCONCEPTOS.Item("B2%N").Total = 0
      mCONCEPTOS.Item("BIETU").Total = 0

      For Each mCONCEPTO In mCONCEPTOS
        With mCONCEPTO
          Dim mCLAVE As String = .Clave.Trim & ","
          ' A concept counts here only if it is a perception ("P"), has a nonzero Total, has
          ' Totaliza set and its key appears in the space-stripped Conceptos2pSn list. The rate is
          ' applied as stored, with no division by 100. For example, a Total of 5000 at 0.02 adds
          ' 100 to "2%SN" and 5000 to "B2%N".
          If InStr("," & Replace(MOD_GLOBAL.gPARAMS02.Conceptos2pSn, " ", ""), "," & mCLAVE) And .TipoConcepto.Trim = "P" And .Total <> 0 And .Totaliza Then
            mCONCEPTOS.Item("2%SN").Total += .Total * gPARAMS02._2PorcientoSobreNomina
            mCONCEPTOS.Item("B2%N").Total += .Total
          End If
          ' The key must be a whole entry of the list; there is no type or Totaliza filter.
          If InStr("," & Replace(MOD_GLOBAL.gPARAMS02.ConceptosIETU, " ", "") & ",", "," & .Clave.Trim & ",") Then mCONCEPTOS.Item("BIETU").Total += .Total
        End With
      Next

    Catch ex As Exception
      MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
    End Try
  End Function


  Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      ' The worker's incapacity and absence days are copied in as totals. Then only one pay total
      ' is zeroed: "CHEQ" for card or cheque payment, "TOTA" otherwise.
      mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
      mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
      If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
        mCONCEPTOS.Item("CHEQ").Total = 0
      Else
        mCONCEPTOS.Item("TOTA").Total = 0
      End If
    Catch ex As Exception
      MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
    End Try
  End Function

  Public Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mPERIODO
        With mCONCEPTOS
          Dim mDIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
          Dim mDIVISAS_CAPTURADAS As Double = .Item("50").Total
          Dim mDIVISAS_TOTALES As Double

          ' If "01A" has no capture at all, the function returns early, and "61" and "50" are left
          ' untouched.
          If .Item("01A").Cap1 = 0 And
           .Item("01A").Cap2 = 0 And
           .Item("01A").Cap3 = 0 Then
            Exit Function
          End If

          ' Cap1 is a foreign amount converted at TipoCambio, while Cap3 is taken as already
          ' converted. For example, Cap1 100 at rate 20 gives 2000, and half of that, 1000, is
          ' kept. If only Cap2 is set, the half stays 0.
          If .Item("01A").Cap1 Then
            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
            mDIVISAS_TOTALES = .Item("01A").Total / 2
          ElseIf .Item("01A").Cap3 Then
            .Item("01A").Total = .Item("01A").Cap3
            mDIVISAS_TOTALES = .Item("01A").Total / 2
          End If


          ' The first nonzero capture wins. Otherwise "61" is derived as the half minus "65A"; for
          ' example, 1000 minus 300 is 700. The derived value is stored back as a capture with an
          ' incidence for the worker.
          If .Item("61").Cap1 Then
            .Item("61").Total = .Item("61").Cap1
          ElseIf .Item("61").Cap2 Then
            .Item("61").Total = .Item("61").Cap2
          ElseIf .Item("61").Cap3 Then
            .Item("61").Total = .Item("61").Cap3
          Else
            .Item("61").Total = mDIVISAS_TOTALES - .Item("65A").Total
            .Item("61").Cap1 = .Item("61").Total
            .Item("61").Capturado = True
            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
          End If

          ' Cap1 is replaced by itself minus "CHEQ", so the stored capture no longer holds the
          ' amount typed in. When "50" has no capture, it becomes "61" minus "CHEQ"; for example,
          ' 700 minus 200 gives 500.
          If mCONCEPTOS.Item("50").Cap1 Then
            .Item("50").Cap1 = .Item("50").Cap1 - mCONCEPTOS.Item("CHEQ").Total
            .Item("50").Total = .Item("50").Cap1
            .Item("50").Capturado = True
            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
          ElseIf mCONCEPTOS.Item("50").Cap2 Then
            .Item("50").Total = mCONCEPTOS.Item("50").Cap2
          ElseIf mCONCEPTOS.Item("50").Cap3 Then
            .Item("50").Total = mCONCEPTOS.Item("50").Cap3
          Else
            .Item("50").Cap1 = .Item("61").Total - mCONCEPTOS.Item("CHEQ").Total
            .Item("50").Total = .Item("50").Cap1
            .Item("50").Capturado = True
            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
          End If

        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
    End Try
  End Function

  Public Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      Dim mCONCEPTO As CLS_CONCEPTO
      For Each mCONCEPTO In mCONCEPTOS
        If InStr(MOD_GLOBAL.gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
        End If
      Next
    Catch ex As Exception
      MessageBox.Show("c_IETU() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Total minus Exento is added to whatever the bucket already holds, and nothing here resets it.
  ''' The code mapping matches c_PGR1_PERCEPCION_GRAVADA_, but that function sums Gravado instead.
  ''' </summary>
  Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTO
        Select Case .Reglamento
          Case 80 : mCONCEPTOS.Item("PGR1").Total += .Total - .Exento
          Case 86 : mCONCEPTOS.Item("PGR2").Total += .Total - .Exento
          Case 79 : mCONCEPTOS.Item("PGR3").Total += .Total - .Exento
        End Select
      End With
    Catch ex As Exception
      MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
    End Try
  End Sub

  Protected Sub fnAplicaSaldoSyDeducciones(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                                AplicaSaldos As Boolean,
                                                Operacion As String)

    Try

      Dim mCONCEPTO As CLS_CONCEPTO

      For Each mCONCEPTO In mCONCEPTOS
        With mCONCEPTO
          ' Each deduction that was captured takes its first nonzero capture, checked in the order
          ' Cap1, Cap2, Cap3, or 0 if none is set. A deduction that was not captured goes through
          ' the balance calculation only when AplicaSaldos is set and the concept tracks a
          ' balance.
          If .TipoConcepto.Trim.ToUpper = "D" Then
            If .Capturado Then
              If .Cap1 Then
                .Total = .Cap1
              ElseIf .Cap2 Then
                .Total = .Cap2
              ElseIf .Cap3 Then
                .Total = .Cap3
              Else
                .Total = 0
              End If
            ElseIf AplicaSaldos AndAlso .IsManejaSaldo Then
              fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
            End If
            ' Deductions are cleared of exempt and taxed parts so that they add nothing to the
            ' EXEN and PGR sums.
            .Exento = 0
            .Gravado = 0
          End If
        End With
      Next
    Catch ex As Exception
      MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
    End Try
  End Sub

  Public Function fnUltimoAniversario(FechaIngreso As Date) As Date
    Dim mFEC1 As Date
    Dim mFEC2 As Date
    Dim mFECHA As String
    ' mDIA holds the month and mMES holds the day. The string built below therefore reads
    ' day/month/year, and Convert.ToDateTime parses it with the current culture.
    Dim mDIA As Integer = FechaIngreso.Month
    Dim mMES As Integer = FechaIngreso.Day


    ' A 29 February hire date becomes the 28th in a non-leap year.
    If (mDIA = 2 And mMES = 29) AndAlso Date.IsLeapYear(Now.Year) = False Then
      mFECHA = mMES - 1 & "/" & mDIA & "/" & Now.Year.ToString
    Else
      mFECHA = mMES & "/" & mDIA & "/" & Now.Year.ToString
    End If

    mFEC1 = Convert.ToDateTime(mFECHA)
    Dim mDIAS As Integer = DateDiff(DateInterval.Day, mFEC1, Date.Now)
    ' This year's anniversary is used only once at least one day boundary has passed since it. An
    ' anniversary falling today gives 0, so the previous year's date is returned. For example, a
    ' hire on day 15 of month 3 gives this year's date when today is in month 6, and last year's
    ' when today is day 1 of month 3.
    If mDIAS > 0 Then
      mFEC2 = mFEC1
    Else
      If (mDIA = 2 And mMES = 29) AndAlso Date.IsLeapYear(Now.Year - 1) = False Then
        mFECHA = mMES - 1 & "/" & mDIA & "/" & Now.Year - 1
      Else
        mFECHA = mMES & "/" & mDIA & "/" & Now.Year - 1
      End If
      mFEC2 = Convert.ToDateTime(mFECHA)

    End If
    fnUltimoAniversario = mFEC2
  End Function

End Class
