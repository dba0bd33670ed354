' Computes one worker's payroll concept amounts for a period, and writes the results into the
' concept collection rather than returning them. Entries are keyed by code, and the functions
' share state only through mCONCEPTOS and the global PagoVigencia parameter. When a concept is
' captured, Cap1 is usually a day count multiplied by SueldoDiario, while Cap2 or Cap3 is a direct
' amount. When it is not captured, the days come from a companion counter such as DNOM, DVIG or
' DIASF. p_02_SeptimoDia reads the "01" total, so p_01_Sueldo must run first. Any exception is
' shown in a message box and swallowed.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MINETRACORE

Partial Public Class CLS_PELBENEX
	Implements I_FORMULARIO

       Dim OPERACION As String

#Region "FORMULAS DE CALCULO"

       '01 SUELDO........................................
       Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)

           Try
               With mTRABAJADOR
                   With mCONCEPTOS
                       With mPERIODO

                           ' A captured sueldo takes precedence over DVIG and the computed path.
                           ' Within the capture, Cap1 beats Cap2, and if both are zero the total
                           ' is 0.
                           If mCONCEPTOS.Item("01").Capturado = True Then
                               If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                   ' Assigns rather than adds, which overwrites DNOM with the
                                   ' captured days. p_02_SeptimoDia later adds its own days with
                                   ' +=, so it must run after this line. For example, Cap1 = 7
                                   ' with SueldoDiario = 300 gives DNOM = 7 and a total of 2100.
                                   mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                   mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                               ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                   ' Cap2 is a direct amount used as is. DNOM and Cap1 stay
                                   ' untouched, so no day count is recorded on this path.
                                   mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                               Else
                                   mCONCEPTOS.Item("01").Total = 0
                               End If
                           ElseIf mCONCEPTOS.Item("DVIG").Capturado = True Then
                               ' A captured DVIG supplies the days when "01" itself was not
                               ' captured. Cap1 is overwritten with it so the stored days match
                               ' the total computed on the next line.
                               mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                               mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                           Else
                               ' Any value other than exactly "NO" selects DVIG.Total as the day
                               ' source. Comparison is case-sensitive under default string rules,
                               ' so "No" also falls to DVIG.
                               If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                   mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DNOM").Total
                               Else
                                   mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                               End If

                               ' Called right before the vigencia check on every non-captured run.
                               ' Keep the two calls together if this block is reordered.
                               mTRABAJADOR.LoadKardexBasico()
                               'Aqui ya hace la validacion y busca el sueldo de cada vigencia para sumarlo si tuvo movimiento
                               If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, .TipoNomina.ToString.Trim) = True And modo = "N" Then
                                   'Suma el sueldo de la vigencia que se entregó por el vigente.
                                   mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, .TipoNomina.ToString.Trim)
                                   ' The total is taken whole from vig_sueldo_diario as filled by
                                   ' the call above, with no multiplication by Cap1 here. Cap1
                                   ' only records the days. Because VB's And does not
                                   ' short-circuit, GetValidaSueldosVigenciaMovimiento runs even
                                   ' when modo is not "N".
                                   mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                               Else
                                   ' Reached when the check fails or when modo is anything but
                                   ' "N". The result is plain days times daily salary, for example
                                   ' 6 × 300 = 1800.
                                   mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                               End If


                           End If

                           ' Nothing in sueldo is exempt, so Gravado always equals Total on every
                           ' path of this function.
                           mCONCEPTOS.Item("01").Exento = 0
                           ' Gravado is recomputed after Exento so that the pair stays consistent
                           ' if Exento ever becomes non-zero.
                           mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento
                           ' PGR1 accumulates with +=, so it must start at the right value before
                           ' this worker's run. Calling p_01_Sueldo twice in one run adds the
                           ' sueldo twice.
                           mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total

                       End With
                   End With
               End With
           Catch ex As Exception
               ' Only the message is shown. Values already written above, such as DNOM or Cap1,
               ' remain in the collection, and the caller carries on.
               MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
           End Try
       End Function

       '02 SEPTIMO DIA
       Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               With mPERIODO
                   With mCONCEPTOS.Item("02")
                       ' Reset first so that any period whose Categoria does not begin with "S"
                       ' ends with a zero septimo dia. Exento and Gravado are left as they were on
                       ' that path.
                       .Total = 0
                       ' Only the first character of Categoria is tested. An empty Categoria makes
                       ' Mid return an empty string, so the concept stays 0.
                       If Mid(mPERIODO.Categoria, 1, 1) = "S" Then

                           ' The capture is used as is and the computed path is skipped. Cap1 is
                           ' days, Cap2 then Cap3 are direct amounts, and all zeros give 0.
                           If .Capturado Then
                               If .Cap1 <> 0 Then
                                   .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                                   ' Adds rather than assigns. This relies on p_01_Sueldo having
                                   ' already set DNOM, for example 6 days of sueldo plus Cap1 = 1
                                   ' gives DNOM = 7.
                                   mCONCEPTOS.Item("DNOM").Total += .Cap1
                                   ' SEPD.Total is overwritten with the captured septimo days,
                                   ' replacing any value it held.
                                   mCONCEPTOS.Item("SEPD").Total = .Cap1
                               ElseIf .Cap2 <> 0 Then
                                   .Total = .Cap2
                               ElseIf .Cap3 <> 0 Then
                                   .Total = .Cap3
                               Else
                                   .Total = 0
                               End If
                           Else
                               If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                   ' Cap1 records the days from SEPD: its Cap1 when PagoVigencia
                                   ' is "NO", otherwise its Total. The total below is not derived
                                   ' from this Cap1.
                                   .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                               Else
                                   .Cap1 = mCONCEPTOS.Item("SEPD").Total
                               End If
                               mTRABAJADOR.LoadKardexBasico()
                               ' This check has no modo condition, unlike the one in p_01_Sueldo.
                               ' LoadKardexBasico is called again just before it.
                               If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True Then
                                   ' One sixth of the already computed sueldo total, approximated
                                   ' as 0.1666. For example, "01".Total = 2100 gives 349.86. This
                                   ' reads "01".Total, so it depends on p_01_Sueldo running first
                                   ' in the same pass.
                                   .Total = mCONCEPTOS.Item("01").Total * 0.1666
                               Else
                                   ' A sixth of the daily salary for each DVIG day. For example,
                                   ' SueldoDiario 300 and DVIG 6 gives 50 × 6 = 300.
                                   .Total = (mTRABAJADOR.SueldoDiario / 6) * mCONCEPTOS.Item("DVIG").Total
                               End If
                           End If
                           ' Only reached for "S" categories, so other categories keep their
                           ' previous Exento and Gravado.
                           mCONCEPTOS.Item("02").Exento = 0
                           mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                       End If
                   End With

               End With
           Catch ex As Exception
               MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
           End Try
       End Function

       '02A FALTA INJUSTIFICADA
       Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Deductions in this group follow one pattern. A captured Cap1 is days that are
               ' stored into their counter and turned negative, while Cap2 and Cap3 are copied
               ' without a sign flip, so their sign must already be entered. For example, Cap1 = 2
               ' with SueldoDiario 300 stores DIASF = 2 and a total of -600.
               With mCONCEPTOS.Item("02A")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASF").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       ' When not captured, the days come from DIASF.Total. With zero days the
                       ' total is 0.
                       .Cap1 = mCONCEPTOS.Item("DIASF").Total
                       .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                   End If
                   ' The deduction is fully taxable, so Gravado equals the negative Total.
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
           End Try
       End Function

       '02B INCAPACIDAD ENFER GENERAL
       Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Same capture rules as faltas injustificadas, with DINCAP as the day counter.
               ' Captured Cap1 days overwrite DINCAP before the negative total is computed.
               With mCONCEPTOS.Item("02B")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DINCAP").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                       ' For example, DINCAP = 3 at SueldoDiario 250 gives a total of -750.
                       .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02B_IncapEG : " + ex.Message)
           End Try
       End Function

       '02C. INCAPACIDAD MATERNIDAD
       Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Same pattern with DIASM as the day counter. The result is a negative amount of
               ' days times SueldoDiario unless Cap2 or Cap3 supplies it directly.
               With mCONCEPTOS.Item("02C")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASM").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASM").Total
                       .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                   End If

                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
           End Try
       End Function

       '02D. INCAPACIDAD RIESGO DE TRABAJO
       Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Same pattern with DIAST. The captured days are written back into DIAST so that
               ' other readers of the counter see the captured value.
               With mCONCEPTOS.Item("02D")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIAST").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIAST").Total
                       .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_02D_IncapRT : " + ex.Message)
           End Try
       End Function

       '02E. PERMISO SOLIDARIO
       Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Same pattern with DIASO. Cap2 wins over Cap3 when both are non-zero, because the
               ' ElseIf chain stops at the first non-zero value.
               With mCONCEPTOS.Item("02E")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASO").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASO").Total
                       .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
           End Try
       End Function

       '02F. PERMISO S/SUELDO
       Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Same pattern with DIASP. When not captured, Cap1 is overwritten with DIASP.Total
               ' on every run.
               With mCONCEPTOS.Item("02F")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASP").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASP").Total
                       .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
           End Try
       End Function

       '02G. Retardos
       Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Each unit counted in DIASR is charged as a full SueldoDiario, for example 2 units
               ' at 300 give -600.
               With mCONCEPTOS.Item("02G")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASR").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASR").Total
                       .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02G_Retardos : " + ex.Message)
           End Try
       End Function

       '02H. SUSPENDIDO
       Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Same negative pattern with DIASS as the day counter.
               With mCONCEPTOS.Item("02H")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASS").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASS").Total
                       .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02H_Suspendido : " + ex.Message)
           End Try
       End Function

       '02I. PERMISO C/SUELDO
       Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Unlike the deductions above, there is no -1 factor here. Cap1 days at
               ' SueldoDiario produce a positive total, for example 2 × 300 = 600, with DIASC as
               ' the counter.
               With mCONCEPTOS.Item("02I")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASC").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASC").Total
                       .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
           End Try
       End Function

       '02J. DESCANSO X VAC
       Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Positive amount using DIASX days. Here a captured Cap1 means days.
               ' p_02J_DESCANSO_X_VAC writes the same "02J" entry but treats Cap1 as an amount, so
               ' which function runs decides Cap1's meaning.
               With mCONCEPTOS.Item("02J")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASX").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASX").Total
                       .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
           End Try
       End Function

       '02J. DESCANSO X VAC
       Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               With mCONCEPTOS
                   With mTRABAJADOR

                       ' Any capture takes Cap1 directly as the total, without Cap2 or Cap3
                       ' fallbacks and without multiplying by SueldoDiario.
                       If mCONCEPTOS.Item("02J").Capturado Then
                           mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("02J").Cap1
                       Else
                           mCONCEPTOS.Item("02J").Cap1 = mCONCEPTOS.Item("DIASX").Total
                           ' For example, DIASX = 5 at SueldoDiario 300 gives 1500.
                           mCONCEPTOS.Item("02J").Total = (mCONCEPTOS.Item("DIASX").Total) * .SueldoDiario
                       End If
                       ' Unlike p_02J_DescansoXVac, this adds the "02J" total into PGR1 with +=,
                       ' so running it twice in one pass counts it twice.
                       mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("02J").Total
                       mCONCEPTOS.Item("02J").Exento = 0
                       mCONCEPTOS.Item("02J").Gravado = mCONCEPTOS.Item("02J").Total - mCONCEPTOS.Item("02J").Exento
                   End With
               End With
           Catch ex As Exception
               MessageBox.Show("p_02J_DESCANSO_X_VAC : " + ex.Message)
           End Try
       End Function

       '02K PERMISOS AL 50%
       Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               With mCONCEPTOS
                   ' Only a capture sets the total, from Cap1. Otherwise "02K".Total keeps
                   ' whatever value it already held, and that value is still added to PGR1.
                   If .Item("02K").Capturado Then
                       .Item("02K").Total = .Item("02K").Cap1
                   End If
                   .Item("PGR1").Total += .Item("02K").Total
                   .Item("02K").Exento = 0
                   .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
               End With
           Catch ex As Exception
               MessageBox.Show("P_02K_PERMISOS_AL_50 : " + ex.Message)
           End Try
       End Function

       '02L. FALTA JUSTIFICADA
       Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Captured Cap1 days are stored in DIASL. The non-captured path reads its days from
               ' DIASJ.Total instead.
               With mCONCEPTOS.Item("02L")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASL").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASJ").Total
                       .Total = mCONCEPTOS.Item("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02L_FaltaJust : " + ex.Message)
           End Try
       End Function

       '02U. Permiso S/Goce Apoyo
       Function p_02U_PermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Same negative pattern with DIASU as the day counter.
               With mCONCEPTOS.Item("02U")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASU").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASU").Total
                       .Total = mCONCEPTOS.Item("DIASU").Total * mTRABAJADOR.SueldoDiario * -1
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02U_PermisoSinGoceApoyo : " + ex.Message)
           End Try
       End Function

       '02Z. Permiso con Goce Contingencia Covid-19
       Function p_02Z_PermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' Positive, like 02I. Days from DIASZ or captured Cap1 are multiplied by
               ' SueldoDiario, while Cap2 and Cap3 are used as is.
               With mCONCEPTOS.Item("02Z")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           mCONCEPTOS.Item("DIASZ").Total = .Cap1
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       ElseIf .Cap3 <> 0 Then
                           .Total = .Cap3
                       Else
                           .Total = 0
                       End If
                   Else
                       .Cap1 = mCONCEPTOS.Item("DIASZ").Total
                       .Total = mCONCEPTOS.Item("DIASZ").Total * mTRABAJADOR.SueldoDiario
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02Z_PermisoConGoceContingencia : " + ex.Message)
           End Try
       End Function

       '02M DIAS PAGADOS
       Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

           Try
               ' Captured Cap1 days become a negative amount and Cap2 is taken directly. There is
               ' no Cap3 fallback, and when not captured the total is left unchanged.
               With mCONCEPTOS.Item("02M")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                       ElseIf .Cap2 <> 0 Then
                           .Total = .Cap2
                       Else
                           .Total = 0
                       End If
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With

           Catch ex As Exception
               MessageBox.Show("p_02M_DiasPagadosMas : " + ex.Message)
           End Try
       End Function

       '02P PERMISO POR PATERNIDAD 5 DIAS
       Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
           Try
               ' When captured, Cap1 is treated as the amount itself rather than days. Cap2 and
               ' Cap3 are ignored, so only a non-zero Cap1 produces a total.
               With mCONCEPTOS.Item("02P")
                   If .Capturado Then
                       If .Cap1 <> 0 Then
                           .Total = .Cap1
                       Else
                           .Total = 0
                       End If
                   Else
                       ' When not captured, the days come from DPXP and the result is positive,
                       ' for example 5 × 300 = 1500.
                       .Cap1 = mCONCEPTOS.Item("DPXP").Total
                       .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                   End If
                   .Exento = 0
                   .Gravado = .Total - .Exento
               End With
           Catch ex As Exception
               MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
           End Try
       End Function

#End Region

   End Class
