' Computes payroll perception concepts 41A through 44Z for one worker in one period by reading and
' rewriting entries of the concept collection, which is keyed by concept code. Most functions
' follow one pattern: a captured concept takes a captured field as its Total, otherwise the Total
' is derived or left as already set, and then Exento and Gravado are assigned. Taxable totals are
' accumulated into PGR1, except the savings fund 42, which feeds its taxable part into PSGR.
' Functions share state only through the collections passed in and the globals gPARAMS02 and
' gdtDATOsEXTRAS, so call order matters: 41B reads 40B, which 41C writes; 44Z consumes 44, 44A and
' 28; the 43 liquidation reads 71. Each function catches its own exception and shows it in a
' message box, leaving any writes made before the failure in place.
Imports System.Math


Partial Public Class CLS_CRYSTAL_CIS_506
  Implements I_FORMULARIO

#Region "PRIMA DOMINICAL"

#End Region

#Region "PERCEPCIONES NORMALES"

  ''' <summary>
  ''' Attendance bonus 41A. A captured value is used first; a month-end bonus is then added on top.
  ''' The result is copied into 53E and added to PGR1, with nothing exempt.
  ''' </summary>
  Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        Dim pst As CLS_TRABAJADORc = mTRABAJADOR
        Dim PER As CLS_PERIODO = mPERIODO

        If .Item("41A").Capturado Then
          ' Cap2 takes precedence over Cap1 whenever it is nonzero, so a captured zero in Cap2
          ' falls back to Cap1.
          If .Item("41A").Cap2 <> 0 Then
            .Item("41A").Total = .Item("41A").Cap2
          Else
            .Item("41A").Total = .Item("41A").Cap1
          End If
        End If


        ' Applies only for company 012 on the period that closes the month. Characters 5 to 7 of
        ' the trimmed position key choose the amount, for example "ABCD610X" gives "610" and adds
        ' 150. The addition also applies to an uncaptured Total.
        If pst.ClaveCompania.Trim = "012" And PER.IsMesFin Then
          If Mid(pst.ClavePuesto.Trim, 5, 3) = "605" Or Mid(pst.ClavePuesto.Trim, 5, 3) = "615" Or Mid(pst.ClavePuesto.Trim, 5, 3) = "623" Then
            .Item("41A").Total += 100
          End If
          If Mid(pst.ClavePuesto.Trim, 5, 3) = "610" Or Mid(pst.ClavePuesto.Trim, 5, 3) = "628" Then
            .Item("41A").Total += 150
          End If
          If Mid(pst.ClavePuesto.Trim, 5, 3) = "612" Or Mid(pst.ClavePuesto.Trim, 5, 3) = "613" Or Mid(pst.ClavePuesto.Trim, 5, 3) = "616" Or Mid(pst.ClavePuesto.Trim, 5, 3) = "601" Or Mid(pst.ClavePuesto.Trim, 5, 3) = "607" Or Mid(pst.ClavePuesto.Trim, 5, 3) = "608" Then
            .Item("41A").Total += 80
          End If
        End If


        ' 53E is overwritten but PGR1 is accumulated, so this function must run only once per
        ' calculation, or PGR1 counts 41A twice.
        .Item("53E").Total = .Item("41A").Total
        .Item("PGR1").Total += .Item("41A").Total
        .Item("41A").Exento = 0
        .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
      End With
    Catch Err As Exception
      MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & Err.Message)
    End Try

  End Function

  ''' <summary>
  ''' Perfect attendance 41B. When it is not captured, only company 005 branch 005 derives it, from
  ''' the captured Cap1 of 40B rather than its Total. Otherwise the Total stays as it was.
  ''' </summary>
  Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        Dim pst As CLS_TRABAJADORc = mTRABAJADOR
        If .Item("41B").Capturado Then
          .Item("41B").Total = .Item("41B").Cap1
        ElseIf pst.ClaveCompania.Trim = "005" And pst.ClaveSucursal.Trim = "005" Then
          .Item("41B").Total = .Item("40B").Cap1
        End If
        .Item("PGR1").Total += .Item("41B").Total
        .Item("41B").Exento = 0
        .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
      End With
    Catch Err As Exception
      MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & Err.Message)
    End Try

  End Function


  ''' <summary>
  ''' Attendance bonus 41C, expressed in days of salary. When captured, Cap1 is a day count, for
  ''' example 2 days at a SueldoDiario of 300 gives 600. The amount is mirrored into 40B as fully
  ''' taxable, but only 41C is added to PGR1.
  ''' </summary>
  Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        Dim pst As CLS_TRABAJADORc = mTRABAJADOR
        If .Item("41C").Capturado Then
          .Item("41C").Total = .Item("41C").Cap1 * pst.SueldoDiario
          .Item("40B").Total = .Item("41C").Total
          .Item("40B").Exento = 0.0
          .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
        Else
          ' Automatic case: company 002, factor category S, worker type SNA or SPA, and department
          ' 304 or 1022. The bonus is one day of salary.
          If pst.ClaveCompania.Trim = "002" And pst.CategoriaFactor = "S" And (pst.TipoTrabajador.Trim = "SNA" Or pst.TipoTrabajador.Trim = "SPA") And (pst.ClaveDepartamento.Trim = "304" Or pst.ClaveDepartamento.Trim = "1022") Then
            .Item("41C").Total = pst.SueldoDiario

            ' The bonus is lost if absences not offset by DIASO remain, or if any DIASR days
            ' exist. With DAUS 1 and DIASO 1 the difference is zero, so the bonus is kept when
            ' DIASR is 0.
            If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
              .Item("41C").Total = 0
            End If

            .Item("40B").Total = .Item("41C").Total
            .Item("40B").Exento = 0.0
            .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
          End If
        End If
        .Item("PGR1").Total += .Item("41C").Total
        .Item("41C").Exento = 0
        .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
      End With
    Catch Err As Exception
      MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & Err.Message)
    End Try

  End Function

  ''' <summary>
  ''' Productivity 41D. It is taken from Cap1 only when captured; otherwise any Total set elsewhere
  ''' is kept and still added to PGR1.
  ''' </summary>
  Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("41D").Capturado Then
          .Item("41D").Total = .Item("41D").Cap1
        End If
        .Item("PGR1").Total += .Item("41D").Total
        .Item("41D").Exento = 0
        .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
      End With
    Catch Err As Exception
      MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & Err.Message)
    End Try

  End Function

  ''' <summary>
  ''' Same pattern as 41D, applied to 41E.
  ''' </summary>
  Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      With mCONCEPTOS
        If .Item("41E").Capturado Then
          .Item("41E").Total = .Item("41E").Cap1
        End If
        .Item("PGR1").Total += .Item("41E").Total
        .Item("41E").Exento = 0
        .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
      End With
    Catch Err As Exception
      MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & Err.Message)
    End Try

  End Function

  ''' <summary>
  ''' Savings fund 42. The amount is either captured, or computed as daily salary times eligible
  ''' days times a percentage. It is capped per period, split into exempt and taxable parts, and its
  ''' taxable part is added to PSGR.
  ''' </summary>
  Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
    Try

      Dim MaxExento As Double
      Dim MaxDiasDelPeriodo As Double
      Dim DiasAhorro As Double
      Dim ImporteFondoAhorro As Double
      Dim SalarioTopeFondoAhorro As Double
      Dim PorcentajeFondoAhorroTrabajador As Double
      Dim DiasAhorroBase As Double = 0
      Dim DiasAusentismo As Double = 0


      Dim PER As CLS_PERIODO = mPERIODO
      Dim pst As CLS_TRABAJADORc = mTRABAJADOR
      Dim doc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
      Dim doxM As CLS_COLLECTION_CONCEPTOS = mANUALES


      ' The capping wage is the daily UMA or the minimum wage, depending on the concept's flags.
      ' Separate flags govern the period cap and the exempt cap.
      SalarioTopeFondoAhorro = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
      Dim SalarioTopeFondoAhorroExento As Double = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

      'prima vacacional
      Dim DVAC As Double = doc.Item("DVAC").Total
      ' In mode F, vacation days count neither toward the period cap nor toward the fund days.
      If MOD_CALCULO = "F" Then
        DVAC = 0
      End If

      ' The monthly cap is 13% of ten monthly wages, prorated per day and multiplied by the
      ' period's day count. For example, a wage of 100 gives 3900 per month, which is 130 per day,
      ' or 1950 for 15 days.
      MaxDiasDelPeriodo = SalarioTopeFondoAhorro * 30 * 10 * 0.13
      MaxDiasDelPeriodo = (MaxDiasDelPeriodo / 30) * (doc.Item("DNOM").Total + DVAC + doc.Item("SEPD").Total + doc.Item("DPEND").Total + doc.Item("DIASO").Total)


      ' The exempt limit uses the same monthly formula, reduced by the exempt amount already
      ' accumulated this month in EX42 and floored at zero. For example, 3900 - 3000 = 900.
      MaxExento = SalarioTopeFondoAhorroExento * 30 * 10 * 0.13
      MaxExento -= doxM.Item("EX42").AcumuladoMensual
      MaxExento = IIf(MaxExento <= 0, 0, MaxExento)


      Dim DiasDelMesDividio = PER.Dias

      ' A captured amount is treated as fully exempt, and neither cap is applied to it.
      If mCONCEPTOS("42").Capturado Then
        If mCONCEPTOS("42").Cap1 <> 0.0 Then

          mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
          ImporteFondoAhorro = mCONCEPTOS("42").Total

        Else
          ImporteFondoAhorro = 0.0
          mCONCEPTOS("42").Total = ImporteFondoAhorro
        End If


        ' In mode F the fund is cleared and uncaptured unless concept 42 is flagged as a finiquito
        ' concept.
        If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
          ImporteFondoAhorro = 0.0
          mCONCEPTOS("42").Cap1 = ImporteFondoAhorro
          mCONCEPTOS("42").Cap2 = ImporteFondoAhorro
          mCONCEPTOS("42").Cap3 = ImporteFondoAhorro
          mCONCEPTOS("42").Total = ImporteFondoAhorro
          mCONCEPTOS("42").Capturado = False
        End If

        doc.Item("42").Exento = ImporteFondoAhorro

      Else

        ' The exclusion lists are comma-delimited and matched as ",key,", so each list needs a
        ' leading and a trailing comma. On a match, the jump skips every write, and 42 keeps its
        ' previous values.
        If InStr(gPARAMS02.NoPagaFondoDepto, "," & pst.ClaveDepartamento.Trim & ",") <> 0 Then
          GoTo salir
        End If

        If InStr(gPARAMS02.NoPagaFondoPuesto, "," & pst.ClavePuesto.Trim & ",") <> 0 Then
          GoTo salir
        End If


        'SE MODIFICA PARA QUE NO TOME EN CUENTA LOS DIAS DE FALTA E INHABIL
        DiasAhorro = doc.Item("DVIG").Total + DVAC + doc.Item("SEPD").Total + doc.Item("DPEND").Total
        ' Eligible days are DVIG plus vacation, DIASC, DPEND and SEPD, minus absences net of
        ' DIASO, floored at zero.
        DiasAhorroBase = DVAC + doc.Item("DIASC").Total + doc.Item("DPEND").Total + doc.Item("SEPD").Total

        DiasAusentismo = doc.Item("DAUS").Total - doc.Item("DIASO").Total
        ' TOMAR EN CUENTA SI HA TENIDO FALTAS, ANTES DE LA ALTA

        DiasAhorro = doc.Item("DVIG").Total + DiasAhorroBase - DiasAusentismo

        If DiasAhorro <= 0 Then
          DiasAhorro = 0
        End If


        ' Workers whose type starts with S use the FondoAhorroSp rate; all other workers use
        ' FondoAhorroCp.
        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
          PorcentajeFondoAhorroTrabajador = gPARAMS02.FondoAhorroSp
        Else
          PorcentajeFondoAhorroTrabajador = gPARAMS02.FondoAhorroCp
        End If

        ' For example, a salary of 300, 15 days and a rate of 0.13 give 585. Cap1 keeps the day
        ' count that produced the amount.
        ImporteFondoAhorro = pst.SueldoDiario * DiasAhorro * PorcentajeFondoAhorroTrabajador


        doc.Item("42").Cap1 = DiasAhorro
        doc.Item("42").Total = ImporteFondoAhorro

        If MOD_CALCULO = "F" And Not mCONCEPTOS("42").IsFiniquito Then
          ImporteFondoAhorro = 0.0
          mCONCEPTOS("42").Cap1 = ImporteFondoAhorro
          mCONCEPTOS("42").Cap2 = ImporteFondoAhorro
          mCONCEPTOS("42").Cap3 = ImporteFondoAhorro
          mCONCEPTOS("42").Total = ImporteFondoAhorro
          mCONCEPTOS("42").Capturado = False
        End If


        ' The period cap limits the amount paid. The exempt part is the smaller of that amount and
        ' the remaining exempt limit.
        If ImporteFondoAhorro > MaxDiasDelPeriodo Then
          ImporteFondoAhorro = MaxDiasDelPeriodo
        End If

        If ImporteFondoAhorro > MaxExento Then
          ' Exento = 10 UMA
          doc.Item("42").Exento = MaxExento
        Else
          doc.Item("42").Exento = ImporteFondoAhorro
        End If


      End If


      'SE PAGA NETO 


      doc.Item("42").Total = ImporteFondoAhorro
      ' EX42 carries this period's exempt amount. Only the part above it is added to PSGR.
      doc.Item("EX42").Total = doc.Item("42").Exento

      doc.Item("PSGR").Total += (doc.Item("42").Total - doc.Item("EX42").Total)
      'Se Actualiza el 07 Marzo 2012, Se agrega la validación
      If PER.TipoNomina = 6 Then
        doc.Item("42").Total = 0.0
        doc.Item("EX42").Total = 0.0
        doc.Item("42").Exento = 0.0
        doc.Item("42").Gravado = 0.0
      End If
      ' For company 001, the worker's extra data row marks executive compensation. A null
      ' COMP_EJECUTIVA value or a missing row counts as not executive.
      If pst.ClaveCompania.Trim = "001" Then
        Dim drEVENTOS As DataRow()
        Dim Ejecutivas As Boolean
        drEVENTOS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & pst.Clave.Trim.Replace("'", "''") & "'")
        Ejecutivas = False
        If drEVENTOS.Length > 0 Then
          Ejecutivas = IIf(Not IsDBNull(drEVENTOS(0)("COMP_EJECUTIVA")), drEVENTOS(0)("COMP_EJECUTIVA"), False)
        End If
        ' For executives, the fund is deducted from a positive concept 13, which becomes fully
        ' taxable. For example, 5000 - 585 leaves 4415.
        If Ejecutivas = True Then
          If doc.Item("13").Total > 0 Then
            doc.Item("13").Total -= doc.Item("42").Total
            doc.Item("13").Exento = 0
            doc.Item("13").Gravado = doc.Item("13").Total - doc.Item("13").Exento
          End If
        End If
      End If

    Catch err As Exception
      MessageBox.Show("p_42_FONDO_AHORRO_ : " & err.Message)
    End Try
' Target of the department and position exclusion jumps, which exit without touching 42, EX42 or
' PSGR.
salir:
  End Function

  ''' <summary>
  ''' Fund interest 42A. When captured, the first nonzero field among Cap1, Cap2 and Cap3 is used.
  ''' Otherwise Total is left unchanged. The concept is neither exempt nor taxable here and is not
  ''' added to PGR1.
  ''' </summary>
  Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim doc = mCONCEPTOS("42A")

      If doc.Capturado Then
        If doc.Cap1 <> 0.0 Then
          doc.Total = doc.Cap1
        ElseIf doc.Cap2 <> 0.0 Then
          doc.Total = doc.Cap2
        ElseIf doc.Cap3 <> 0.0 Then
          doc.Total = doc.Cap3
        Else
          doc.Total = 0.0
        End If
      End If

      doc.Exento = 0
      doc.Gravado = 0.0
    Catch Err As Exception
      MessageBox.Show("p_42A_InteresesFondoAhorro : " & Err.Message)
    End Try

  End Function


  ''' <summary>
  ''' Gas vouchers under key 43, which is the same key the 43 liquidation function writes.
  ''' </summary>
  Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("43").Capturado Then
          .Item("43").Total = .Item("43").Cap1
        End If
        .Item("PGR1").Total += .Item("43").Total
        .Item("43").Exento = 0
        .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
      End With
    Catch Err As Exception
      MessageBox.Show("p_43_ValesGasolina_() : " & Err.Message)
    End Try

  End Function

  ''' <summary>
  ''' Return of the worker's fund (44). When not captured, the Total comes from the balance of saldo
  ''' 54 if that balance exists; otherwise the Total is left unchanged.
  ''' </summary>
  Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim doc = mCONCEPTOS("44")
      If doc.Capturado Then
        If doc.Cap1 <> 0.0 Then
          doc.Total = doc.Cap1
        ElseIf doc.Cap2 <> 0.0 Then
          doc.Total = doc.Cap2
        ElseIf doc.Cap3 <> 0.0 Then
          doc.Total = doc.Cap3
        Else
          doc.Total = 0.0
        End If
      Else
        If mSALDOS("54") IsNot Nothing Then
          doc.Total = mSALDOS("54").Saldo
        End If

      End If
      doc.Exento = 0
      doc.Gravado = 0.0
    Catch Err As Exception
      MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & Err.Message)
    End Try

  End Function

  ''' <summary>
  ''' Same as 44, but it draws on the company fund balance 54A.
  ''' </summary>
  Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim doc = mCONCEPTOS("44A")
      If doc.Capturado Then
        If doc.Cap1 <> 0.0 Then
          doc.Total = doc.Cap1
        ElseIf doc.Cap2 <> 0.0 Then
          doc.Total = doc.Cap2
        ElseIf doc.Cap3 <> 0.0 Then
          doc.Total = doc.Cap3
        Else
          doc.Total = 0.0
        End If
      Else
        If mSALDOS("54A") IsNot Nothing Then
          doc.Total = mSALDOS("54A").Saldo
        End If

      End If
      doc.Exento = 0
      doc.Gravado = 0.0
    Catch Err As Exception
      MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & Err.Message)
    End Try

  End Function

  ''' <summary>
  ''' Worker fund liquidation, also written to key 43. When not captured, the Total is 54's annual
  ''' accumulation minus half of 71, for example 10000 - 800/2 = 9600. Exento and Gravado are left
  ''' untouched.
  ''' </summary>
  Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim doc = mCONCEPTOS("43")
      If doc.Capturado Then
        If doc.Cap1 <> 0.0 Then
          doc.Total = doc.Cap1
        ElseIf doc.Cap2 <> 0.0 Then
          doc.Total = doc.Cap2
        ElseIf doc.Cap3 <> 0.0 Then
          doc.Total = doc.Cap3
        Else
          doc.Total = 0.0
        End If
      Else

        doc.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
      End If
    Catch Err As Exception
      MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & Err.Message)
    End Try

  End Function

  Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    Try
      Dim doc = mCONCEPTOS("43A")
      If doc.Capturado Then
        If doc.Cap1 <> 0.0 Then
          doc.Total = doc.Cap1
        ElseIf doc.Cap2 <> 0.0 Then
          doc.Total = doc.Cap2
        ElseIf doc.Cap3 <> 0.0 Then
          doc.Total = doc.Cap3
        Else
          doc.Total = 0.0
        End If
      Else
        ' This uses the same formula, taken from the company fund 54A, and likewise leaves Exento
        ' and Gravado untouched.
        doc.Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
      End If
    Catch Err As Exception
      MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & Err.Message)
    End Try

  End Function


  ''' <summary>
  ''' Combined fund liquidation 44Z. It must run after 44 and 44A, because it sums their totals plus
  ''' 28, for example 4000 + 4000 + 500 = 8500.
  ''' </summary>
  Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        'VALIDACION DE CONCEPTO CAPTURADO
        If .Item("44Z").Capturado Then
          ' If every captured field is zero, the existing Total is kept rather than reset.
          If .Item("44Z").Cap1 <> 0.0 Then
            .Item("44Z").Total = .Item("44Z").Cap1
          ElseIf .Item("44Z").Cap2 <> 0.0 Then
            .Item("44Z").Total = .Item("44Z").Cap2
          ElseIf .Item("44Z").Cap3 <> 0.0 Then
            .Item("44Z").Total = .Item("44Z").Cap3
          End If
        Else

          'SUMATORIA DE LOS CONCEPTOS 44,44A, 28
          .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total

        End If

        'VOLVEMOS A EQUILIBRAR LAS BOLSAS
        .Item("44").Total = 0
        ' These concepts are zeroed so that each amount is paid only once, inside 44Z. The zeroing
        ' happens even when 44Z was captured.
        .Item("44A").Total = 0
        .Item("28").Total = 0

        'CONSIDERAMOS LOS MONTOS EXENTOS Y GRAVADOS DE EL CONCEPTO
        .Item("44Z").Exento = 0
        ' The liquidation is recorded as neither exempt nor taxable.
        .Item("44Z").Gravado = 0


      End With
    Catch Err As Exception
      MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & Err.Message)
    End Try

  End Function

#End Region




End Class
