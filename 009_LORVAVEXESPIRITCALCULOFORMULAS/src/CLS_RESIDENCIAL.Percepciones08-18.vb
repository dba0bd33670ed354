' Computes the earnings concepts of a payroll period by writing into a shared concept collection
' keyed by codes such as "08", "10" or "17". Each public method sets its concept's Total, Exento
' and Gravado and adds the taxable part to PGR1; where a concept has an exempt part, that part
' also goes to EXEN or to an EX-prefixed concept. The overtime method merges overtime records by
' week, splits each week's hours into double and triple hours, and prices them through the private
' helpers. The helpers return arrays holding pay, exempt amount, taxable amount and a running
' exempt total, measured against a cap derived from GetSalarioMinimo_. PGR1, EXEN and most Cap1
' fields are added to rather than set, so calling a method again adds its amounts a second time.
#Region " imports "

Imports LORVAVEX.ESPIRIT.CONCEPTOS.CONCEPTOS
Imports LORVAVEX.CONCEPTOS.INTERFACES
Imports LORVAVEX.DEFINICIONES.EXCEPCIONES

#End Region

Partial Public Class CLS_RESIDENCIAL
  Implements I_FORMULARIO

#Region "Prestaciones del periodo"

  Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try

      With mCONCEPTOS
        ' When the concept is captured, Total is Cap1 days at twice the daily salary plus the Cap2
        ' amount; for example, Cap1 1, SueldoDiario 400 and Cap2 50 give 850. When it is not
        ' captured, the Total already held is kept.
        If .Item("08").Capturado Then
          .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2D) + .Item("08").Cap2
        End If
        .Item("PGR1").Total += .Item("08").Total

        ' Exento is zero, so the whole amount is taxable.
        .Item("08").Exento = 0
        .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
    End Try

  End Function

  Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
    ' With no overtime records, the method leaves every concept untouched and returns Nothing.
    If mCONCEPTOSHrs Is Nothing Then Exit Function
    Try
      With mCONCEPTOS
        ' Only these three totals are reset. Concepts 17, 18, EX17, EX18, EXEN and the Cap1 fields
        ' are added to on top of whatever they already hold.
        .Item("10").Total = 0
        .Item("EX10").Total = 0
        .Item("11").Total = 0

        Dim AcumExentoP As Double = 0
        ' nSem holds the week of the previous record and starts at 0.
        Dim nSem As Int32

        ' Receives one merged record per week, looked up by the week number as text.
        Dim mTIEMPoEXTRAC As New CLS_TIEMPoEXTRA_COLLECTION
        Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA
        Dim mTIEMPoEXTRAA As CLS_TIEMPoEXTRA


        Dim mDoblesReg As Double()
        Dim m10Triples As Double()
        Dim mDescansoReg As Double()
        Dim mFestivoReg As Double()

        Dim dSalarioMinimo As Double

        ' Records of one week are merged only while they arrive one after another; each change of
        ' week starts a new merged record.
        For Each mTIEMPoEXTRAA In mCONCEPTOSHrs
          If mTIEMPoEXTRAA.Semana <> nSem Then
            mTIEMPoEXTRA = New CLS_TIEMPoEXTRA
            mTIEMPoEXTRA.ClaveConcepto = mTIEMPoEXTRAA.Semana.ToString()
          Else
            mTIEMPoEXTRA = mTIEMPoEXTRAC(mTIEMPoEXTRAA.Semana.ToString())
          End If

          mTIEMPoEXTRA.DescansoActuales += mTIEMPoEXTRAA.DescansoActuales
          mTIEMPoEXTRA.DescansoAnteriores += mTIEMPoEXTRAA.DescansoAnteriores
          mTIEMPoEXTRA.DescansoTotal += mTIEMPoEXTRAA.DescansoTotal

          mTIEMPoEXTRA.FestivoActual += mTIEMPoEXTRAA.FestivoActual
          mTIEMPoEXTRA.FestivoAnteriores += mTIEMPoEXTRAA.FestivoAnteriores
          mTIEMPoEXTRA.FestivoTotal += mTIEMPoEXTRAA.FestivoTotal

          mTIEMPoEXTRA.HorasExtraActuales += mTIEMPoEXTRAA.HorasExtraActuales
          mTIEMPoEXTRA.HorasExtraAnteriores += mTIEMPoEXTRAA.HorasExtraAnteriores
          mTIEMPoEXTRA.HorasExtraTotales += mTIEMPoEXTRAA.HorasExtraTotales

          mTIEMPoEXTRA.ClavePeriodo = mTIEMPoEXTRAA.ClavePeriodo
          mTIEMPoEXTRA.Semana = mTIEMPoEXTRAA.Semana
          ' A merged week counts as truncated if any one of its records is.
          mTIEMPoEXTRA.IsSemanaTrunca = mTIEMPoEXTRA.IsSemanaTrunca Or mTIEMPoEXTRAA.IsSemanaTrunca

          If mTIEMPoEXTRAA.Semana <> nSem Then mTIEMPoEXTRAC.Add(mTIEMPoEXTRA)
          nSem = mTIEMPoEXTRAA.Semana
        Next

        For Each mTIEMPoEXTRAA In mTIEMPoEXTRAC
          AcumExentoP = 0
          ' Fixed at 1. It makes the doubles limit 9 hours and is passed as the nExentos factor,
          ' so the cap in the double-hour and rest-day helpers is 5 minimum salaries; SUB_FESTIVO_
          ' replaces this factor with its own.
          dSalarioMinimo = 1
          Dim nHoras As Int32 = 9 * dSalarioMinimo
          ' The first 9 hours of the week are doubles and the rest are triples: 12 hours give 9
          ' and 3, 7 hours give 7 and 0.
          mTIEMPoEXTRAA.HorasExtraDobles += IIf(mTIEMPoEXTRAA.HorasExtraActuales >= nHoras, nHoras, mTIEMPoEXTRAA.HorasExtraActuales)
          mTIEMPoEXTRAA.HorasExtraTriples += IIf(mTIEMPoEXTRAA.HorasExtraActuales >= nHoras, mTIEMPoEXTRAA.HorasExtraActuales - nHoras, 0)

          ' Truncated weeks get no pricing at all, so their hours add nothing to any concept.
          If Not mTIEMPoEXTRAA.IsSemanaTrunca Then
            mDoblesReg = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPoEXTRAA.HorasExtraDobles, 0, dSalarioMinimo, AcumExentoP)
            .Item("10").Cap1 += mTIEMPoEXTRAA.HorasExtraDobles
            .Item("10").Total += mDoblesReg(0)
            .Item("EX10").Total += mDoblesReg(1)
            .Item("PGR1").Total += mDoblesReg(2)
            .Item("10").Exento += mDoblesReg(1)
            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

            ' AcumExentoP carries exempt amounts into the later calls of the same week, so the
            ' order double, holiday, rest day decides which concept uses up the cap first.
            AcumExentoP += mDoblesReg(3)

            ' Triple hours have no exemption. Slot 1 stays zero, Exento of 11 is forced to zero
            ' and the whole amount goes to PGR1.
            m10Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPoEXTRAA.HorasExtraTriples)
            .Item("11").Cap1 += mTIEMPoEXTRAA.HorasExtraTriples
            .Item("11").Total += m10Triples(0)
            .Item("PGR1").Total += m10Triples(2)
            .Item("11").Exento = 0
            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

            mFestivoReg = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPoEXTRAA.FestivoActual, 0, dSalarioMinimo, AcumExentoP)
            .Item("17").Cap1 += mTIEMPoEXTRAA.FestivoActual
            .Item("17").Total += mFestivoReg(0)
            .Item("EX17").Total += mFestivoReg(1)
            .Item("PGR1").Total += mFestivoReg(2)
            .Item("17").Exento += mFestivoReg(1)
            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

            AcumExentoP += mFestivoReg(3)

            mDescansoReg = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPoEXTRAA.DescansoActuales, 0, dSalarioMinimo, AcumExentoP)
            .Item("18").Cap1 += mTIEMPoEXTRAA.DescansoActuales
            .Item("18").Total += mDescansoReg(0)
            .Item("EX18").Total += mDescansoReg(1)
            .Item("PGR1").Total += mDescansoReg(2)
            .Item("18").Exento += mDescansoReg(1)
            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            AcumExentoP += mDescansoReg(3)
          End If
        Next

        ' Only the exempt sums of doubles, holidays and rest days reach EXEN, because triple hours
        ' are fully taxable.
        .Item("EXEN").Total += .Item("EX10").Total
        .Item("EXEN").Total += .Item("EX17").Total
        .Item("EXEN").Total += .Item("EX18").Total
      End With

    Catch ex As Exception
      MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
    End Try

  End Function

  ''' <summary>
  ''' Prices triple hours at SueldoDiario/8 per hour times 3: SueldoDiario 400 and 3 hours give 450.
  ''' The array has four slots, and only slots 0 and 2 are set. Zero or negative hours return all
  ''' zeros, and an exception shows a message and returns Nothing.
  ''' </summary>
  Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
    Try
      With mTRABAJADOR
        Dim res(3) As Double

        If Horas > 0 Then
          res(0) = .SueldoDiario / 8 * 3 * Horas


          res(2) = res(0)

          res(2) = res(0)


        End If
        Return res
      End With
    Catch ex As Exception
      MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Prices double hours at twice SueldoDiario/8 per hour. Slot 0 is pay, 1 the exempt amount, 2
  ''' the taxable amount and 3 the exempt total counted so far. The exempt part is limited to MaxEx,
  ''' which is Min × 5 × nExentos, and AcumEx carries what earlier concepts of the same week have
  ''' already used.
  ''' </summary>
  Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal Horas As Double, _
                                              ByVal MontoAnterior As Double, _
                                              ByVal nExentos As Integer, _
                                              ByVal AcumEx As Double) As Double()
    Try
      With mTRABAJADOR
        Dim mPeriodoActual As CLS_PERIODO = mPERIODO

        Dim res(4) As Double
        ' Zero or negative hours return five zeros.
        If Horas > 0 Then
          Dim Min As Double = GetSalarioMinimo_(mTRABAJADOR, mPeriodoActual)
          Dim MaxEx As Double = Min * 5 * nExentos

          res(0) = .SueldoDiario / 8 * 2 * Horas

          ' At or below the minimum salary, the whole amount is exempt and slot 2 stays zero.
          If .SueldoDiario <= Min Then
            res(1) = res(0)
            res(3) = res(0)
          ElseIf res(0) / 2 <= MaxEx Then
            res(1) = res(0) / 2
            res(2) = res(0) / 2
            res(3) = res(0) / 2
          Else
            res(1) = MaxEx
            res(2) = res(0) - MaxEx
            res(3) = MaxEx
          End If

          ' If earlier use plus this amount passes the cap, the exempt part shrinks to the room
          ' left, never below zero. For example, MaxEx 1000, AcumEx 900 and 150 give an exempt
          ' part of 100 and a slot 3 of 1000. Otherwise slot 3 becomes AcumEx plus this amount.
          If AcumEx + res(3) > MaxEx Then
            res(1) = MaxEx - AcumEx
            If res(1) < 0 Then res(1) = 0
            res(3) = MaxEx
          Else
            res(3) = AcumEx + res(3)
          End If

        End If
        Return res
      End With
    Catch ex As Exception
      MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Uses the same exemption rules as the double-hour helper but prices whole rest days at twice
  ''' SueldoDiario, with no hourly division: SueldoDiario 400 and 1 day give 800. Zero or negative
  ''' days return zeros.
  ''' </summary>
  Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal Dias As Double, _
                                 ByVal MontoAnterior As Double, _
                                 ByVal nExentos As Double, _
                                 ByVal AcumEx As Double) As Double()
    Try
      With mTRABAJADOR
        Dim mPeriodoActual As CLS_PERIODO = mPERIODO

        Dim res(4) As Double
        If Dias > 0 Then
          Dim Min As Double = GetSalarioMinimo_(mTRABAJADOR, mPeriodoActual)
          Dim MaxEx As Double = Min * 5 * nExentos

          res(0) = .SueldoDiario * 2 * Dias

          If .SueldoDiario <= Min Then
            res(1) = res(0)
            res(3) = res(0)
          ElseIf res(0) / 2 <= MaxEx Then
            res(1) = res(0) / 2
            res(2) = res(0) / 2
            res(3) = res(0) / 2
          Else
            res(1) = MaxEx
            res(2) = res(0) - MaxEx
            res(3) = MaxEx
          End If

          If AcumEx + res(3) > MaxEx Then
            res(1) = MaxEx - AcumEx
            If res(1) < 0 Then res(1) = 0
            res(3) = MaxEx
          Else
            res(3) = AcumEx + res(3)
          End If

        End If
        Return res
      End With
    Catch ex As Exception
      MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Uses the same pricing and exemption rules as the rest-day helper, but ignores the nExentos it
  ''' is given and derives the cap factor from the days worked.
  ''' </summary>
  Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, _
                                   ByVal nExentos As Double, _
                                   ByVal AcumEx As Double) As Double()
    Try
      With mTRABAJADOR
        Dim mPeriodoActual As CLS_PERIODO = mPERIODO

        Dim res(4) As Double
        If Dias > 0 Then
          Dim Min As Double = GetSalarioMinimo_(mTRABAJADOR, mPeriodoActual)
          ' Rounds days up to whole days: 1.5 gives 2, 2 gives 2 and 0.5 gives 1. The cap
          ' therefore grows by 5 minimum salaries for each day that was started.
          nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

          Dim MaxEx As Double = Min * 5 * nExentos

          res(0) = .SueldoDiario * 2 * Dias

          If .SueldoDiario <= Min Then
            res(1) = res(0)
            res(3) = res(0)
          ElseIf res(0) / 2 <= MaxEx Then
            res(1) = res(0) / 2
            res(2) = res(0) / 2
            res(3) = res(0) / 2
          Else
            res(1) = MaxEx
            res(2) = res(0) - MaxEx
            res(3) = MaxEx
          End If

          If AcumEx + res(3) > MaxEx Then
            res(1) = MaxEx - AcumEx
            If res(1) < 0 Then res(1) = 0
            res(3) = MaxEx
          Else
            res(3) = AcumEx + res(3)
          End If
        End If
        Return res
      End With
    Catch ex As Exception
      MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Takes Cap1 as an amount when the concept is captured; otherwise the Total already held is
  ''' kept. The whole amount is taxable.
  ''' </summary>
  Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("10A").Capturado Then
          .Item("10A").Total = .Item("10A").Cap1
        End If


        .Item("PGR1").Total += .Item("10A").Total

        .Item("10A").Exento = 0
        .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
      End With

    Catch ex As Exception
      MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
    End Try

  End Function

#End Region

#Region "Prestaciones anuales"
  ''' <summary>
  ''' Total is Cap1 days of SueldoDiario plus the Cap2 amount, all taxable. When Cap1 is zero, the
  ''' Total already held is kept and Cap2 is added to it.
  ''' </summary>
  Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          If .Item("12").Cap1 <> 0 Then
            .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
          End If

          .Item("12").Total += .Item("12").Cap2
          .Item("PGR1").Total += .Item("12").Total

          .Item("12").Exento = 0
          .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Follows the same rule as p_12_ANTICIPO_SUELDO_: Cap1 days of SueldoDiario, Cap2 added on top,
  ''' and a zero Cap1 keeps the Total already held.
  ''' </summary>
  Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          If .Item("13").Cap1 <> 0 Then
            .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
          End If

          .Item("13").Total += .Item("13").Cap2
          .Item("PGR1").Total += .Item("13").Total

          .Item("13").Exento = 0
          .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Cap1 is a taxable amount and Cap2 an exempt amount, and each feeds its own accumulator: the
  ''' taxable part goes to PGR1 and the exempt part to EXEN, unlike most concepts here, which add
  ''' their whole Total to PGR1.
  ''' </summary>
  Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        Dim Exentos As Double
        Dim Gravados As Double

        If .Item("14").Cap1 <> 0 Then
          Gravados = .Item("14").Cap1
        End If

        If .Item("14").Cap2 <> 0 Then
          Exentos = .Item("14").Cap2
        End If

        .Item("14").Total = Gravados + Exentos

        .Item("PGR1").Total += Gravados
        .Item("EXEN").Total += Exentos

        .Item("14").Exento = Exentos
        .Item("14").Gravado = Gravados

      End With
    Catch ex As Exception
      MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
    End Try
  End Function

  Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      ' Both branches give Cap1 × 2 × SueldoDiario, since a zero Cap1 yields zero either way.
      With mCONCEPTOS
        'Turnos Dobels
        'Verifico si la formula es Capturada o automática
        If .Item("15").Capturado Then 'Es manual
          'Es Capturada
          If .Item("15").Cap1 <> 0 Then 'Es cap1 o cap2?
            'Es cap1
            .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2D)
          Else
            'El cap1 fue puesto en cero.
            .Item("15").Total = 0
          End If
        Else
          'No es capturada
          .Item("15").Total = .Item("15").Cap1 *
                            (mTRABAJADOR.SueldoDiario * 2D)
        End If
        ' Cap2 is added as a plain amount after the day-based part.
        .Item("15").Total += .Item("15").Cap2

        'Calcular la prestación gravable
        .Item("PGR1").Total += .Item("15").Total

        .Item("15").Exento = 0
        .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Follows the same rule as p_12_ANTICIPO_SUELDO_, with a zero Cap1 keeping the Total already
  ''' held before Cap2 is added.
  ''' </summary>
  Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          If .Item("16").Cap1 <> 0 Then
            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
          End If

          .Item("16").Total += .Item("16").Cap2
          .Item("PGR1").Total += .Item("16").Total

          .Item("16").Exento = 0
          .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Cap1 is taken directly as the amount and overwrites Total every time; the whole amount is
  ''' taxable.
  ''' </summary>
  Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        .Item("16A").Total = .Item("16A").Cap1

        .Item("PGR1").Total += .Item("16A").Total

        .Item("16A").Exento = 0
        .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Like concept 16A, Total is overwritten with Cap1 on every call.
  ''' </summary>
  Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        'Capturado, gravado
        .Item("16B").Total = .Item("16B").Cap1

        .Item("PGR1").Total += .Item("16B").Total

        .Item("16B").Exento = 0
        .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
      End With
    Catch ex As Exception
      MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
    End Try
  End Function

  ''' <summary>
  ''' Overwrites Total with Cap1 days at twice SueldoDiario plus Cap2. Half of Total is exempt up to
  ''' a cap of 5 minimum salaries when Cap1 is under 2, or 10 minimum salaries otherwise.
  ''' </summary>
  Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          Dim mPeriodoActual As CLS_PERIODO = mPERIODO

          Dim Min As Double = GetSalarioMinimo_(mTRABAJADOR, mPeriodoActual)


          ' The whole Total goes to PGR1 even though part of it is then marked exempt.
          .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
          .Item("PGR1").Total += .Item("17").Total

          .Item("17").Exento = 0

          ' For example, Cap1 1, SueldoDiario 400, Cap2 0 and Min 200 give a Total of 800; half is
          ' 400, under the cap of 1000, so 400 is exempt and 400 taxable.
          If .Item("17").Cap1 < 2 Then
            If .Item("17").Total / 2 > Min * 5 Then
              .Item("17").Exento = Min * 5
            Else
              .Item("17").Exento = .Item("17").Total / 2
            End If
          Else
            If .Item("17").Total / 2 > Min * 10 Then
              .Item("17").Exento = Min * 10
            Else
              .Item("17").Exento = .Item("17").Total / 2
            End If
          End If


          ' EX17 is set, not added to, and EXEN is not touched here, unlike in the overtime
          ' method.
          .Item("EX17").Total = .Item("17").Exento
          .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
    End Try
  End Function


  ''' <summary>
  ''' Applies the same rules as p_17_FESTIVOTRABAJADO_ to concept 18 and sets EX18.
  ''' </summary>
  Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          Dim mPeriodoActual As CLS_PERIODO = mPERIODO

          Dim Min As Double = GetSalarioMinimo_(mTRABAJADOR, mPeriodoActual)


          .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
          .Item("PGR1").Total += .Item("18").Total

          .Item("18").Exento = 0

          ' For example, Cap1 3, SueldoDiario 400 and Min 200 give a Total of 2400; half is 1200,
          ' under the cap of 2000, so 1200 is exempt and 1200 taxable.
          If .Item("18").Cap1 < 2 Then
            If .Item("18").Total / 2 > Min * 5 Then
              .Item("18").Exento = Min * 5
            Else
              .Item("18").Exento = .Item("18").Total / 2
            End If
          Else
            If .Item("18").Total / 2 > Min * 10 Then
              .Item("18").Exento = Min * 10
            Else
              .Item("18").Exento = .Item("18").Total / 2
            End If
          End If


          .Item("EX18").Total = .Item("18").Exento
          .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
    End Try
  End Function

#End Region

End Class
