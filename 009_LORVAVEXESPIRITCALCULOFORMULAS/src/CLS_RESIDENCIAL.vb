' Computes one worker's payroll concepts for a period by reading and writing entries of the shared
' concept collection, which is keyed by code. Each method chooses between a captured override and
' a derived value. A captured Cap1 is usually a count of days priced at SueldoDiario, while Cap2
' or Cap3 is an amount taken as it stands. When nothing is captured, the days come from a counter
' concept such as DNOM, SEPD, DIASF or DPXP. Captured days are written back into those counters
' and earnings are added into PGR1, so state passes between methods and call order matters.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.COLECCIONES
Imports LORVAVEX.ESPIRIT.OBJETOS

Partial Public Class CLS_RESIDENCIAL

   Implements I_FORMULARIO


   Private OPERACION As String


#Region "PERCEPCIONES"

#Region "OK"
   ''' <summary>
   ''' Base salary, concept 01. The result goes into 01.Total and is added to PGR1. Inside the
   ''' nested With blocks, a leading dot refers to the innermost object (mCONCEPTOS, then mPERIODO),
   ''' which is why worker fields are qualified explicitly.
   ''' </summary>
   Public Function p_01_Sueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         Dim SUELDO_PROM As Double
         Dim SUELDO_VIG As Double

         With mTRABAJADOR

            With mCONCEPTOS
               ' A captured value takes priority over every derived calculation. Cap1 is checked
               ' first, then Cap2, and if both are zero the total is 0.
               If .Item("01").Capturado = True Then

                  ' Cap1 is a day count. It overwrites DNOM.Total, which p_02 later adds to, so
                  ' this method must run before p_02 or the seventh-day days are lost.
                  If .Item("01").Cap1 <> 0 Then
                     .Item("DNOM").Total = .Item("01").Cap1
                     .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                  Else
                     ' Cap2 is a ready amount, used unchanged and not multiplied by the daily
                     ' salary.
                     If .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                     Else
                        .Item("01").Total = 0
                     End If
                  End If

               Else

                  ' Any PagoVigencia value other than "NO" takes the days from DVIG instead of
                  ' DNOM. Cap1 keeps that count so later reads can see the days used.
                  If gPARAMS02.PagoVigencia = "NO" Then
                     .Item("01").Cap1 = .Item("DNOM").Total
                  Else
                     .Item("01").Cap1 = .Item("DVIG").Total
                  End If

                  With mPERIODO
                     ' A movement inside the current period splits the pay. DiasMovimiento days
                     ' are paid at the new SueldoDiario and the rest of DVIG at SalarioAnterior.
                     ' The split always uses DVIG, whatever the value of PagoVigencia.
                     If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, .FechaInicial, .FechaFinal) Then
                        Dim _FalsoDia As Integer = 0
                        ' All five conditions must hold to drop one day from the movement days.
                        ' This applies only to a 16-day quincena at month end for category "C"
                        ' when PagoConfianza is on, and the one day then moves to the
                        ' SalarioAnterior part.
                        If .Categoria = "QUINCENAL" And .Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And .IsMesFin = True Then
                           _FalsoDia = 1
                        End If
                        ' Example: DVIG 16, DiasMovimiento 7, _FalsoDia 1, SueldoDiario 500,
                        ' SalarioAnterior 400. SUELDO_PROM = 500 × 6 = 3000 and SUELDO_VIG = 400 ×
                        ' (16 − 6) = 4000, so the total is 7000.
                        SUELDO_PROM = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - _FalsoDia)

                        SUELDO_VIG = mTRABAJADOR.SalarioAnterior * (mCONCEPTOS.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - _FalsoDia))

                        mCONCEPTOS.Item("01").Total = SUELDO_PROM + SUELDO_VIG
                     Else
                        ' With no movement, the whole Cap1 day count is paid at the current daily
                        ' salary.
                        mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                     End If
                  End With


               End If

               ' Exento is fixed at 0, so the whole amount is taxable and Gravado equals Total.
               .Item("01").Exento = 0
               .Item("01").Gravado = .Item("01").Total - .Item("01").Exento


               ' PGR1 is added to rather than set, so it accumulates across the earnings methods.
               ' Each call for the same worker adds the amount again.
               .Item("PGR1").Total += .Item("01").Total

            End With

         End With

      Catch ex As Exception
         ' Exceptions are shown and then passed on to the caller, so the run does not carry on
         ' with partial totals.
         MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
         Throw
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Seventh day, concept 02. It follows the same capture priority as p_01, with Cap3 as a third
   ''' fallback amount.
   ''' </summary>
   Public Function p_02_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02")

            If .Capturado = True Then


               ' Captured days are priced at SueldoDiario, added to the DNOM day count (already
               ' set by p_01) and recorded in SEPD.Total.
               If .Cap1 <> 0 Then
                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                  mCONCEPTOS.Item("DNOM").Total += .Cap1

                  mCONCEPTOS.Item("SEPD").Total = .Cap1
               Else
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If

                  End If

               End If
            Else

               ' Without a capture, PagoVigencia "NO" reads SEPD.Cap1, and any other value reads
               ' SEPD.Total. The chosen count is priced at SueldoDiario.
               If gPARAMS02.PagoVigencia = "NO" Then
                  .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
               Else
                  .Cap1 = mCONCEPTOS.Item("SEPD").Total
               End If

               .Total = .Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Unlike p_01, this total is not added to PGR1.
            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

         End With

      Catch ex As Exception
         ' The error is shown but not rethrown, so the caller continues with whatever this concept
         ' held at the failure. The remaining methods handle errors the same way.
         MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
      End Try
   End Function
#End Region

#End Region

#Region "AUSENTISMOS"
#Region "OK"
   ''' <summary>
   ''' Unjustified absences, concept 02A, as a deduction. The day count is shared through DIASF.
   ''' </summary>
   Public Function p_02A_FaltaInjust(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02A")

            If .Capturado = True Then
               ' Captured days are stored in DIASF and priced negative. For example, 2 days at 450
               ' gives −900.
               If .Cap1 <> 0 Then

                  mCONCEPTOS.Item("DIASF").Total = .Cap1

                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

               Else
                  ' Cap2 and Cap3 are copied with the sign they were entered with. Only Cap1 days
                  ' are negated, so a captured amount must already be negative to reduce pay.
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If

                  End If

               End If
            Else
               ' Without a capture, the days come from DIASF and Cap1 records the count used. Zero
               ' days give a total of 0.
               .Cap1 = mCONCEPTOS.Item("DIASF").Total
               .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            ' Deductions also leave Exento at 0, so Gravado carries the same negative value as
            ' Total.
            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Illness incapacity, concept 02B. It works the same way as p_02A, with the day count kept in
   ''' DINCAP.
   ''' </summary>
   Public Function p_02B_IncapEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02B")

            If .Capturado = True Then
               If .Cap1 <> 0 Then

                  ' The captured day count becomes the DINCAP counter that the non-captured path
                  ' reads back.
                  mCONCEPTOS.Item("DINCAP").Total = .Cap1

                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

               Else

                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If

                  End If
               End If
            Else
               .Cap1 = mCONCEPTOS.Item("DINCAP").Total
               .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02B_IncapEG : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Maternity incapacity, concept 02C. It is a negative day charge, with days shared through
   ''' DIASM.
   ''' </summary>
   Public Function p_02C_IncapMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02C")

            If .Capturado = True Then
               ' Captured Cap1 days are negated, while Cap2 and Cap3 pass through as entered
               ' amounts.
               If .Cap1 <> 0 Then
                  mCONCEPTOS.Item("DIASM").Total = .Cap1
                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
               Else
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If
                  End If
               End If
            Else
               .Cap1 = mCONCEPTOS.Item("DIASM").Total
               .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Work-risk incapacity, concept 02D. It is a negative day charge, with the day count shared
   ''' through DIAST.
   ''' </summary>
   Public Function p_02D_IncapRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02D")

            ' The capture priority is Cap1 days, then Cap2, then Cap3, otherwise 0.
            If .Capturado = True Then
               If .Cap1 <> 0 Then
                  mCONCEPTOS.Item("DIAST").Total = .Cap1
                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
               Else
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If
                  End If
               End If
            Else
               .Cap1 = mCONCEPTOS.Item("DIAST").Total
               .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02D_IncapRT : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Concept 02E is a negative day charge, with the day count shared through DIASO.
   ''' </summary>
   Public Function p_02E_PermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02E")

            If .Capturado = True Then
               ' Captured days overwrite DIASO.Total rather than adding to it.
               If .Cap1 <> 0 Then
                  mCONCEPTOS.Item("DIASO").Total = .Cap1
                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
               Else
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If
                  End If
               End If
            Else
               .Cap1 = mCONCEPTOS.Item("DIASO").Total
               .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Unpaid permit, concept 02F. It is a negative day charge, with the day count shared through
   ''' DIASP.
   ''' </summary>
   Public Function p_02F_PermisoSSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02F")

            ' The branches mirror the other absences: captured days are negated and stored in
            ' DIASP, and otherwise DIASP is priced.
            If .Capturado = True Then
               If .Cap1 <> 0 Then
                  mCONCEPTOS.Item("DIASP").Total = .Cap1
                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
               Else
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If
                  End If
               End If
            Else
               .Cap1 = mCONCEPTOS.Item("DIASP").Total
               .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Lateness, concept 02G. The DIASR count is priced as negative days at the full daily salary.
   ''' </summary>
   Public Function p_02G_Retardos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02G")

            If .Capturado = True Then
               ' For example, Cap1 = 1 with SueldoDiario 300 sets DIASR to 1 and the total to
               ' −300.
               If .Cap1 <> 0 Then
                  mCONCEPTOS.Item("DIASR").Total = .Cap1
                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
               Else
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If
                  End If
               End If
            Else
               .Cap1 = mCONCEPTOS.Item("DIASR").Total
               .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            .Exento = 0
            .Gravado = .Total - .Exento


         End With

      Catch ex As Exception
         MessageBox.Show("p_02G_Retardos : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Suspension, concept 02H. It is a negative day charge, with the day count shared through
   ''' DIASS.
   ''' </summary>
   Public Function p_02H_Suspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02H")

            ' A captured Cap1 overrides DIASS. Cap2 and Cap3 are used only when Cap1 is zero.
            If .Capturado = True Then
               If .Cap1 <> 0 Then
                  mCONCEPTOS.Item("DIASS").Total = .Cap1
                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
               Else
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If

                  End If
               End If
            Else
               .Cap1 = mCONCEPTOS.Item("DIASS").Total
               .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02H_Suspendido : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Paid permit. A captured Cap1 is recorded in DIASC, and the days are paid as in the DIASC
   ''' path below.
   ''' </summary>
   Public Function p_02I_PermisoCSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         ' Unlike the other permits, no -1 factor is applied, so the days add pay. For example, 3
         ' days at 400 gives 1200.
         With mCONCEPTOS.Item("02I")

            If .Capturado = True Then
               If .Cap1 <> 0 Then
                  mCONCEPTOS.Item("DIASC").Total = .Cap1
                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario
               Else
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If
                  End If
               End If
            Else
               .Cap1 = mCONCEPTOS.Item("DIASC").Total
               .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If

            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Paternity permit, concept 02P. It is priced positive from the DPXP day count.
   ''' </summary>
   Public Function p_02P_PermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02P")

            ' Here a captured Cap1 is taken as an amount, not as days. Cap2 and Cap3 are ignored,
            ' and DPXP is not written.
            If .Capturado = True Then
               If .Cap1 <> 0 Then
                  .Total = .Cap1
               Else
                  .Total = 0
               End If
            Else
               ' Without a capture, the DPXP days are priced at SueldoDiario and Cap1 records the
               ' count used.
               .Cap1 = mCONCEPTOS.Item("DPXP").Total
               .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
      End Try
   End Function
#End Region


#End Region

#Region "OTROS TIPOS INCIDENCIAS"
#Region "OK"
   ''' <summary>
   ''' Rest days tied to vacation, concept 02J. They are a negative day charge, with the day count
   ''' shared through DIASX.
   ''' </summary>
   Public Function p_02J_DescansoXVac(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try

         With mCONCEPTOS.Item("02J")

            ' Captured days go into DIASX and are negated. Cap2 and Cap3 are used as entered
            ' amounts.
            If .Capturado = True Then
               If .Cap1 <> 0 Then

                  mCONCEPTOS.Item("DIASX").Total = .Cap1

                  .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

               Else
                  If .Cap2 <> 0 Then
                     .Total = .Cap2
                  Else
                     If .Cap3 <> 0 Then
                        .Total = .Cap3
                     Else
                        .Total = 0
                     End If

                  End If

               End If
            Else
               .Cap1 = mCONCEPTOS.Item("DIASX").Total
               .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1

            End If

            .Exento = 0
            .Gravado = .Total - .Exento

         End With

      Catch ex As Exception
         MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
      End Try
   End Function
#End Region


#End Region

#Region "SIN FORMATEAR"

#Region "OK"
   ''' <summary>
   ''' Commissions, concept 03. The Capturado flag is not checked; the first non-zero of Cap1, Cap2
   ''' and Cap3 becomes the total.
   ''' </summary>
   Public Function p_03_Comisiones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         With mCONCEPTOS


            ' If all three are zero, Total is not reset and keeps whatever value it already held,
            ' and that value is still added to PGR1.
            If .Item("03").Cap1 <> 0 Then
               .Item("03").Total = .Item("03").Cap1
            Else
               If .Item("03").Cap2 <> 0 Then
                  .Item("03").Total = .Item("03").Cap2
               Else
                  If .Item("03").Cap3 <> 0 Then
                     .Item("03").Total = .Item("03").Cap3
                  End If
               End If
            End If


            .Item("PGR1").Total += .Item("03").Total

            .Item("03").Exento = 0
            .Item("03").Gravado = .Item("03").Total - .Item("03").Exento


         End With
      Catch ex As Exception
         MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Concept 04. Cap1 units are priced at the CuartosExtras parameter, and Cap2 is added on top.
   ''' </summary>
   Public Function p_04_CuartosExtras(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try


         With mCONCEPTOS

            If .Item("04").Capturado = True Then
               ' For example, Cap1 3 at a parameter of 50 plus Cap2 20 gives 170. If Cap1 is zero,
               ' Cap2 is added to the existing Total instead of replacing it.
               If .Item("04").Cap1 <> 0 Then
                  .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
               End If
               .Item("04").Total += .Item("04").Cap2
            End If

            ' A non-captured 04 adds its current Total to PGR1 unchanged.
            .Item("PGR1").Total += .Item("04").Total

            .Item("04").Exento = 0
            .Item("04").Gravado = .Item("04").Total - .Item("04").Exento


         End With
      Catch ex As Exception
         MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Pending days, concept 05. It pays days between a hire or rehire in the previous period and
   ''' the start of this one, with the count held in DPEND.
   ''' </summary>
   Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try


         With mCONCEPTOS

            ' DPEND is cleared first, so a value from an earlier call never leaks in when neither
            ' branch sets it.
            .Item("DPEND").Total = 0

            ' A captured DPEND.Cap1 is copied into DPEND and 05.Cap1 and priced at SueldoDiario. A
            ' captured zero leaves 05 untouched.
            If .Item("DPEND").Capturado = True Then
               If .Item("DPEND").Cap1 <> 0 Then
                  .Item("DPEND").Total = .Item("DPEND").Cap1
                  .Item("05").Cap1 = .Item("DPEND").Total
                  .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
               End If
            Else

               ' All conditions are required: nothing was paid in the previous period, the last
               ' movement is "A" or "R", and its date falls inside the previous period's dates.
               ' And binds tighter than AndAlso, so the date check applies to the whole first
               ' part.
               If mTRABAJADOR.PercPeriodoAnt = 0 And _
                (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                     mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then


                  ' This counts calendar days from the movement date to the current period start.
                  ' For example, a movement on the 10th and a period starting on the 16th gives 6
                  ' days.
                  .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                  .Item("05").Cap1 = .Item("DPEND").Total
                  .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

               End If



            End If

            ' 05.Total is added to PGR1 even when neither branch set it, so any value left from
            ' before is included.
            .Item("PGR1").Total += .Item("05").Total

            .Item("05").Exento = 0
            .Item("05").Gravado = .Item("05").Total - .Item("05").Exento


         End With
      Catch ex As Exception
         MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Piecework, concept 06. The Capturado flag is not checked; the first non-zero of Cap1, Cap2
   ''' and Cap3 is taken as an amount.
   ''' </summary>
   Public Function p_06_Destajos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try


         With mCONCEPTOS

            ' When all three are zero, the previous Total stays and is still added to PGR1.
            If .Item("06").Cap1 <> 0 Then
               .Item("06").Total = .Item("06").Cap1
            Else
               If .Item("06").Cap2 <> 0 Then
                  .Item("06").Total = .Item("06").Cap2
               Else
                  If .Item("06").Cap3 <> 0 Then
                     .Item("06").Total = .Item("06").Cap3
                  End If
               End If
            End If


            .Item("PGR1").Total += .Item("06").Total

            .Item("06").Exento = 0
            .Item("06").Gravado = .Item("06").Total - .Item("06").Exento


         End With
      Catch ex As Exception
         MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
      End Try
   End Function
#End Region

#Region "OK"
   ''' <summary>
   ''' Position levelling, concept 07. It pays Cap1 days at SueldoDiario plus the Cap2 amount.
   ''' </summary>
   Function p_07_NivelacionPuesto(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
      Try
         With mCONCEPTOS

            ' For example, Cap1 2, SueldoDiario 300 and Cap2 50 give 650. Without a capture, the
            ' existing Total goes to PGR1 unchanged.
            If .Item("07").Capturado = True Then
               .Item("07").Total = ((.Item("07").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("07").Cap2)
            End If


            .Item("PGR1").Total += .Item("07").Total

            .Item("07").Exento = 0
            .Item("07").Gravado = .Item("07").Total - .Item("07").Exento


         End With
      Catch ex As Exception
         MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
      End Try
   End Function
#End Region


#End Region

End Class
