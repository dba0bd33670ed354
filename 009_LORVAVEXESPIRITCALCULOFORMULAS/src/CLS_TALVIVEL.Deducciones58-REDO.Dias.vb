' Computes deduction concepts and day counters for one worker in one payroll period by writing
' Total, and sometimes Cap1, into entries of the shared mCONCEPTOS collection keyed by concept
' codes. Most deductions follow one pattern: a captured entry takes its manual amount from Cap1,
' and otherwise an automatic amount comes from the global parameters in gPARAMS02 or from worker
' data. The day counters count rows in global absence and disability tables for the worker within
' a date window taken from the period. Several methods read totals of other concepts (PERC, DVIG,
' DPEND, SEPD, DAUS, 56, TOTA, DEDU), so those must already be computed in the same collection
' before these run. Results live only in the collection: the functions return nothing, and any
' exception is shown in a message box while the concept keeps whatever value it had reached.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.ENTIDAD

Partial Public Class CLS_TALVIVEL
  Implements I_FORMULARIO

#Region "EVENTOS DE FORMULAS"


#Region "DEDUCCION"


#Region "DEDUCCION ESPECIALES"

  '**************************************************************
  '
  '
  '                   DEDUCCIONES ESPECIALES
  '
  '
  '
  '**************************************************************

  '-------------------------------------------------------------------------
  'Calcula la formula de la CUOTA_SINDICAL
  'la Eq. se captura.
  Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' A captured entry always ends with Total equal to Cap1, because the zero branch assigns
        ' 0, which is Cap1's own value, so a captured zero yields no deduction.
        If .Item("58").Capturado Then
          If .Item("58").Cap1 <> 0 Then
            .Item("58").Total = .Item("58").Cap1
          Else
            .Item("58").Total = 0
          End If
        Else 'Calcula Automatico
          ' The automatic charge applies only when CategoriaFactor trims to "S"; for any other
          ' value Total is not assigned here and keeps whatever it held before the call.
          If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
            .Item("58").Total = gPARAMS02.CuotaSindicalMonto 'Monto Quincenal
          End If
        End If
      End With
    Catch ex As Exception
      ' A failure, such as a missing "58" key in the collection, is only reported on screen; the
      ' caller gets no error and the calculation continues with the next concept.
      MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
    End Try
  End Function
  Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        If .Item("58A").Capturado Then
          If .Item("58A").Cap1 <> 0 Then
            .Item("58A").Total = .Item("58A").Cap1
          Else
            .Item("58A").Total = 0
          End If
        Else 'Calcula Automatico
          ' VB's And does not short-circuit, so mANUALES.Item("PERC") is evaluated even for
          ' non-"S" workers. The one-time fee is charged only while the annual accumulation of
          ' PERC is exactly 0; otherwise Total is left untouched.
          If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
            .Item("58A").Total = gPARAMS02.InscripcionSindical 'Monto Unico
          End If
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
    End Try
  End Function
  Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Resetting Total first means a non-captured 58B always ends at 0, since this concept has
        ' no automatic calculation.
        .Item("58B").Total = 0
        If .Item("58B").Capturado Then
          If .Item("58B").Cap1 <> 0 Then
            .Item("58B").Total = .Item("58B").Cap1
          Else
            .Item("58B").Total = 0
          End If
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
    End Try
  End Function
  Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        With mTRABAJADOR
          With mPERIODO
            Dim lvdblSalarioMinimo = gPARAMS02.SalarioMinimoDf
            If mCONCEPTOS.Item("59").Capturado Then
              If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
              Else
                mCONCEPTOS.Item("59").Total = 0
              End If
            Else
              'Leer descuento de comedores para el trabajador
              'encontrar el campo de uso de comedor en la tabla DATOS_EXTRAS
              Dim TrabajadorUsaComedor As String = ""
              ' Looks up the worker's rows in the global extras table by trimmed key; only the
              ' first match is used.
              Dim cDatosExtras As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
              If cDatosExtras.Length > 0 Then
                ' A DBNull uso_comedor, or a missing row, leaves an empty string. Only a value
                ' starting with "N" excludes the worker, so both of these cases are still charged
                ' when the other conditions hold.
                TrabajadorUsaComedor = IIf(Not IsDBNull(cDatosExtras(0)("uso_comedor")), cDatosExtras(0)("uso_comedor"), "")
              End If
              'el valor visible en la ventana es el que se tomara para determinar si se cobra


              If gPARAMS02.DescuentoComedor And mCONCEPTOS.Item("PERC").Total > 0 And Mid(TrabajadorUsaComedor.Trim.ToUpper, 1, 1) <> "N" Then
                ' Reached only when the canteen discount parameter is on, the PERC total is
                ' positive and the worker is not flagged "N". Otherwise the non-captured Total of
                ' 59 is not assigned, so DVIG, DPEND, SEPD, DAUS and PERC must be computed before
                ' this method.
                Dim DiasTrabajados As Double
                DiasTrabajados = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                DiasTrabajados = DiasTrabajados - mCONCEPTOS.Item("DAUS").Total
                ' The days are clamped at 0 before the payroll-type reduction, so heavy absences
                ' cannot produce a negative count here.
                DiasTrabajados = IIf(DiasTrabajados < 0, 0, DiasTrabajados)
                '*******************************************************************
                'Diferencia de descuento para trabajadores de 1ª 2ª Nomina
                If mPERIODO.TipoNomina = 1 Then DiasTrabajados -= 1
                ' Payroll type 1 removes one day and type 2 removes two; other types keep the
                ' count. Example: DVIG 15, DPEND 0, SEPD 0 and DAUS 2 give 13, type 2 leaves 11,
                ' and with Alimentos at 20 the charge is 220. A result of 0 or less charges
                ' nothing.
                If mPERIODO.TipoNomina = 2 Then DiasTrabajados -= 2
                '******************************************************************
                mCONCEPTOS.Item("59").Total = IIf(DiasTrabajados > 0, gPARAMS02.Alimentos * DiasTrabajados, 0)
              End If
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
    End Try
  End Function
  Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Same reset-then-capture pattern as 58B, so an uncaptured 60A is always 0.
        .Item("60A").Total = 0
        If .Item("60A").Capturado Then
          If .Item("60A").Cap1 <> 0 Then
            .Item("60A").Total = .Item("60A").Cap1
          Else
            .Item("60A").Total = 0
          End If
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
    End Try
  End Function
  Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          ' Cap1 is a number of days valued at the daily salary, and Cap2 is a flat amount added
          ' to it. Example: SueldoDiario 300, Cap1 2 and Cap2 50 give 650. There is no Capturado
          ' check, so the total is recomputed on every call.
          .Item("61").Total = mTRABAJADOR.SueldoDiario * CDbl(.Item("61").Cap1) + CDbl(.Item("61").Cap2)
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
    End Try
  End Function
  Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. For example, Cap1 0, Cap2
        ' 120 and Cap3 80 give 120. If all three are zero, Total is not assigned and keeps its
        ' previous value.
        If .Item("65").Cap1 <> 0 Then
          .Item("65").Total = CDbl(.Item("65").Cap1)
        ElseIf .Item("65").Cap2 <> 0 Then
          .Item("65").Total = CDbl(.Item("65").Cap2)
        ElseIf .Item("65").Cap3 <> 0 Then
          .Item("65").Total = CDbl(.Item("65").Cap3)
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
    End Try
  End Function
  Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
    Try
      With mCONCEPTOS
        ' Only captured entries are set; an uncaptured 65A keeps whatever Total it already had.
        If .Item("65A").Capturado Then
          If .Item("65A").Cap1 <> 0 Then
            .Item("65A").Total = .Item("65A").Cap1
          Else
            .Item("65A").Total = 0
          End If
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
    End Try
  End Function
  Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Same formula as concept 61: days in Cap1 times SueldoDiario, plus the flat Cap2. For
        ' example, 1.5 days at 200 plus 30 gives 330.
        .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2

      End With
    Catch ex As Exception
      MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
    End Try
  End Function
  Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Total simply mirrors Cap1 on every call, whether or not the entry is flagged as
        ' captured.
        .Item("65C").Total = .Item("65C").Cap1
      End With
    Catch ex As Exception
      MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
    End Try
  End Function
  Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Total mirrors Cap1 unconditionally.
        .Item("65E").Total = .Item("65E").Cap1
      End With
    Catch ex As Exception
      MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
    End Try
  End Function
  Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
    Try
      With mPERIODO
        With mCONCEPTOS
          With mANUALES
            ' Concept 66 is charged only when concept 56 already has a nonzero Total in this run,
            ' so 56 must be calculated first; otherwise 66 is forced to 0.
            If mCONCEPTOS.Item("56").Total <> 0 Then
              If mCONCEPTOS.Item("66").Capturado Then
                ' Captured values are taken as the first nonzero of Cap1, Cap2 and Cap3. When all
                ' are zero, the final branch assigns Cap1, which is 0.
                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                  mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                  mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                  mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                Else
                  mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                End If
              Else 'Calcula Automatico
                ' Inside With mANUALES, .Item("66") refers to the annual collection, so
                ' AcumuladoBimestral is read from mANUALES, not from mCONCEPTOS. Once that
                ' accumulation reaches PolizaSeguroInfonavit, nothing more is charged.
                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                  ' IsBimestreFin is tested before IsBimestreInicio, so a period flagged as both
                  ' takes the end branch. Example: policy 30 with 10 accumulated charges 20 at the
                  ' end or in the middle of the bimester, but the full 30 at its start.
                  If mPERIODO.IsBimestreFin Then
                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                  ElseIf mPERIODO.IsBimestreInicio Then
                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                  Else
                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                  End If
                Else
                  mCONCEPTOS.Item("66").Total = 0
                End If
              End If
            Else
              mCONCEPTOS.Item("66").Total = 0
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
    End Try
  End Function
  Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Total mirrors Cap1 unconditionally.
        .Item("69").Total = .Item("69").Cap1
      End With
    Catch ex As Exception
      MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
    End Try
  End Function
  Public Function d_73_SeguroCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Total is reset and then set to the fixed amount 33 only for category "S", so all other
        ' workers end at 0.
        .Item("73").Total = 0
        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
          .Item("73").Total = 33
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_73_SeguroCroc_ : " & ex.Message)
    End Try
  End Function
  Public Function d_77_ServiCroc_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Same rule as concept 73, with a fixed amount of 2.5 for category "S" and 0 for everyone
        ' else.
        .Item("77").Total = 0
        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
          .Item("77").Total = 2.5
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_77_SeguroCroc_ : " & ex.Message)
    End Try
  End Function
  Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Total mirrors Cap1 unconditionally.
        .Item("85").Total = .Item("85").Cap1
      End With
    Catch ex As Exception
      MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
    End Try
  End Function
  Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Total mirrors Cap1 unconditionally.
        .Item("86").Total = .Item("86").Cap1
      End With
    Catch ex As Exception
      MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
    End Try
  End Function

  '--------------------------------------------
  '   P R E D E D U C C I O N E S
  '--------------------------------------------

  Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        With mTRABAJADOR
          With mPERIODO
            ' Cap1 is overwritten with the value that CLS_CONCEPTO.GetSobreGiro returns for the
            ' trimmed worker key, the current sequence and the period key, so any manual capture
            ' is replaced. Total then copies it.
            mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
            mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
    End Try
  End Function
  Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mCONCEPTOS
        ' Only workers whose trimmed TipoPago equals "EFECTIVO", compared case-insensitively, are
        ' rounded. Other workers leave TOTA, REDO and DEDU unchanged.
        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
          ' Math.Round without a mode rounds halves to even, so 100.50 becomes 100 and 101.50
          ' becomes 102.
          Dim Total As Double = Math.Round(.Item("TOTA").Total, 0)
          ' The difference is the rounding adjustment. TOTA 1234.56 rounds to 1235 with Redo
          ' -0.44, while 1234.40 rounds to 1234 with Redo 0.40.
          Dim Redo As Double = .Item("TOTA").Total - Total
          ' Rounding to two decimals removes binary floating-point residue left by the
          ' subtraction, such as -0.43999999.
          Redo = Math.Round(Redo, 2)
          .Item("REDO").Total = Redo
          .Item("TOTA").Total = Total
          ' Adding REDO to DEDU keeps deductions consistent with the new whole TOTA. A second call
          ' would find TOTA already whole, set REDO to 0 and leave DEDU as is.
          .Item("DEDU").Total += .Item("REDO").Total
        End If
      End With
    Catch ex As Exception
      MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
    End Try
  End Function
#End Region

#End Region


#Region "CONTADORES"

#End Region

#Region "DIAS"  'Dias Trabajados

  '-----------------------------------------------
  'DIAS DE AUSENCIAS
  '-----------------------------------------------
  'Calcula y totaliza los dias de Falta Injustificada
  'DIAS DE TRABAJO 1/2
  Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim lIntTotalFaltas As Integer = 0
            ' A captured count is taken directly from Cap1.
            If mCONCEPTOS.Item("DIASF").Capturado Then 'Es si es capturado
              mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
            Else 'Calcula el Total. -----CALCULO AUTOMATICO-------
              ' The automatic count runs only when PagoVigencia is "NO"; for any other value, a
              ' non-captured DIASF is not assigned.
              If gPARAMS02.PagoVigencia = "NO" Then
                '---Define las fechas entre las que checara las bajas
                Dim lStrFA146 As String
                Dim lDteFechaSup As Date
                Dim lDteFechaInf As Date
                ' Cut type "A" uses the period's cutoff dates and any other value uses its own
                ' start and end dates. Despite the names, lDteFechaSup holds the lower bound and
                ' lDteFechaInf the upper.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                  lDteFechaSup = mPERIODO.FechaCorteInicial
                  lDteFechaInf = mPERIODO.FechaCorteFinal
                Else
                  lDteFechaSup = mPERIODO.FechaInicial
                  lDteFechaInf = mPERIODO.FechaFinal
                End If
                '---Verifica si la fecha de baja del trabajador esta dentro del perido
                If (mTRABAJADOR.FechaUltimoMov >= lDteFechaSup) And (mTRABAJADOR.FechaUltimoMov <= lDteFechaInf) Then
                  ' When FechaUltimoMov falls inside the window, the lower bound moves up to it,
                  ' so only records from that date onward count. For example, a window from day 1
                  ' to 15 with a last movement on day 10 counts days 10 to 15.
                  lDteFechaSup = mTRABAJADOR.FechaUltimoMov
                End If
                '---busca el total de faltas
                lStrFA146 = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lDteFechaSup, "dd/MM/yyyy") & "' and fha194<='" & Format(lDteFechaInf, "dd/MM/yyyy") & "') and (tipo ='F')"
                ' Each gdtFALTAS row with the trimmed worker key, tipo 'F' and fha194 inside the
                ' window counts as one day of absence.
                lIntTotalFaltas = gdtFALTAS.Select(lStrFA146).Length
                ' For payroll type "1" the count is capped at 6, so 8 absences become 6 and 5 stay
                ' 5.
                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lIntTotalFaltas > 6 Then lIntTotalFaltas = 6
                ' Cap1 receives the computed count as well, so the counter shows it as if it had
                ' been entered.
                mCONCEPTOS.Item("DIASF").Cap1 = lIntTotalFaltas
                mCONCEPTOS.Item("DIASF").Total = lIntTotalFaltas
              End If
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
    End Try
  End Function
  '-----------------------------------------------
  'Calcula y totaliza los dias de Permiso por Paternidad
  'DIAS DE TRABAJO 2/2
  Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim lIntTotalDiasPP As Integer = 0
            ' A captured value wins; otherwise the count is computed.
            If mCONCEPTOS.Item("DPXP").Capturado Then 'Es si es capturado
              mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
            Else 'Calcula el Total. -----CALCULO AUTOMATICO-------
              '---Define las fechas entre las que checara las bajas
              Dim lStrFA146 As String
              Dim lDteFechaSup As Date
              Dim lDteFechaInf As Date
              ' Unlike DIASF, there is no PagoVigencia check here, so an uncaptured DPXP is always
              ' counted.
              If gPARAMS02.TipoCorteAusentismo = "A" Then
                lDteFechaSup = mPERIODO.FechaCorteInicial
                lDteFechaInf = mPERIODO.FechaCorteFinal
              Else
                lDteFechaSup = mPERIODO.FechaInicial
                lDteFechaInf = mPERIODO.FechaFinal
              End If
              '---Verifica si la fecha de baja del trabajador esta dentro del perido
              If (mTRABAJADOR.FechaUltimoMov >= lDteFechaSup) And (mTRABAJADOR.FechaUltimoMov <= lDteFechaInf) Then
                lDteFechaSup = mTRABAJADOR.FechaUltimoMov
              End If
              '---busca el total de dias de permiso
              lStrFA146 = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lDteFechaSup, "dd/MM/yyyy") & "' and fha194<='" & Format(lDteFechaInf, "dd/MM/yyyy") & "') and (tipo ='PP')"
              ' Counts gdtAUSENTISMOSc rows of tipo 'PP' for the worker within the window. No cap
              ' is applied for any payroll type.
              lIntTotalDiasPP = gdtAUSENTISMOSc.Select(lStrFA146).Length
              mCONCEPTOS.Item("DPXP").Cap1 = lIntTotalDiasPP
              mCONCEPTOS.Item("DPXP").Total = lIntTotalDiasPP
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
    End Try
  End Function

  '-----------------------------------------------
  'DIAS DE INCAPACIDAD
  '-----------------------------------------------
  'Calcula y totaliza los dias de Incapacidad por Enfermedad General
  Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim lIntTotalDiasI As Integer = 0
            If mCONCEPTOS.Item("DINCAP").Capturado Then 'Es si es capturado
              mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
            Else ''Calcula el Total. -----CALCULO AUTOMATICO-------
              ' As with DIASF, the automatic count is skipped entirely unless PagoVigencia is
              ' "NO".
              If gPARAMS02.PagoVigencia = "NO" Then
                '---Define las fechas entre las que checara las bajas
                Dim lStrFA146 As String
                Dim lDteFechaSup As Date
                Dim lDteFechaInf As Date
                ' The incapacity counters use TipoCorteIncapacidades rather than the absence cut
                ' type to choose between cutoff and period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                  lDteFechaSup = mPERIODO.FechaCorteInicial
                  lDteFechaInf = mPERIODO.FechaCorteFinal
                Else
                  lDteFechaSup = mPERIODO.FechaInicial
                  lDteFechaInf = mPERIODO.FechaFinal
                End If
                '---Verifica si la fecha de baja del trabajador esta dentro del perido
                If (mTRABAJADOR.FechaUltimoMov >= lDteFechaSup) And (mTRABAJADOR.FechaUltimoMov <= lDteFechaInf) Then
                  lDteFechaSup = mTRABAJADOR.FechaUltimoMov
                End If
                '---busca el total de dias de incapacidad
                lStrFA146 = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lDteFechaSup, "dd/MM/yyyy") & "' and FECHA<='" & Format(lDteFechaInf, "dd/MM/yyyy") & "') and (tipo ='I')"
                ' This table is filtered on CLAVE_TRABAJADOR and FECHA with tipo 'I'; each
                ' matching row counts as one day.
                lIntTotalDiasI = gdtINCAPACIDADES.Select(lStrFA146).Length
                ' For payroll type "1", a count of 6 or more is set to 7: 6 becomes 7, 9 becomes 7
                ' and 5 stays 5.
                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lIntTotalDiasI >= 6 Then lIntTotalDiasI = 7
                mCONCEPTOS.Item("DINCAP").Cap1 = lIntTotalDiasI
                mCONCEPTOS.Item("DINCAP").Total = lIntTotalDiasI
              End If
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
    End Try
  End Function
  'Calcula y totaliza los dias de Incapacidad por Maternidad 
  Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    Try
      With mTRABAJADOR
        With mCONCEPTOS
          With mPERIODO
            Dim lIntTotalIM As Integer = 0
            If mCONCEPTOS.Item("DIASM").Capturado Then 'Es si es capturado
              mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
            Else 'Calcula el Total. -----CALCULO AUTOMATICO-------
              If gPARAMS02.PagoVigencia = "NO" Then
                '---Define las fechas entre las que checara las bajas
                Dim lStrFA146 As String
                Dim lDteFechaSup As Date
                Dim lDteFechaInf As Date
                ' The maternity counter shares the incapacity cut type with DINCAP.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                  lDteFechaSup = mPERIODO.FechaCorteInicial
                  lDteFechaInf = mPERIODO.FechaCorteFinal
                Else
                  lDteFechaSup = mPERIODO.FechaInicial
                  lDteFechaInf = mPERIODO.FechaFinal
                End If
                '---Verifica si la fecha de baja del trabajador esta dentro del perido
                If (mTRABAJADOR.FechaUltimoMov >= lDteFechaSup) And (mTRABAJADOR.FechaUltimoMov <= lDteFechaInf) Then
                  lDteFechaSup = mTRABAJADOR.FechaUltimoMov
                End If
                '---busca el total de dias de incapacidad
                lStrFA146 = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lDteFechaSup, "dd/MM/yyyy") & "' and FECHA<='" & Format(lDteFechaInf, "dd/MM/yyyy") & "') and (tipo ='M')"
                ' Counts gdtINCAPACIDADES rows of tipo 'M' for the worker within the window.
                lIntTotalIM = gdtINCAPACIDADES.Select(lStrFA146).Length
                ' For payroll type "1" the count is capped at 6, so 10 days become 6.
                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And lIntTotalIM > 6 Then lIntTotalIM = 6
                mCONCEPTOS.Item("DIASM").Cap1 = lIntTotalIM
                mCONCEPTOS.Item("DIASM").Total = lIntTotalIM
              End If
            End If
          End With
        End With
      End With
    Catch ex As Exception
      MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
    End Try
  End Function
#End Region

#End Region

End Class
