' Computes payroll concept totals held in a CLS_COLLECTION_CONCEPTOS keyed by string codes,
' changing the passed collection in place and returning nothing. The two earnings routines copy a
' captured amount into their own Total and add it to PGR1. The several tax routines then read
' PGR1, derive IMP1, CRED and sometimes SUBS from tax tables, and split the net into 51 when
' positive or 51A when zero or negative, so earnings must run before the tax routine that reads
' PGR1. The two Reglamento 86 routines compute 51B by applying a marginal tax rate, found with
' CLS_IMPUESTOS on a 30-day salary base, to selected concept amounts. Many steps let a captured
' Cap1, Cap2 or Cap3 value override a computed Total, and any exception is shown in a message box
' and ends that routine with its earlier writes kept.
Imports LORVAVEX.ESPIRIT.MINETRA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_VALMEVEL : Implements I_FORMULARIO

	''' <summary>
	''' Sets concept 50 from the first nonzero of Cap1, Cap2, Cap3 (Cap1 0, Cap2 250, Cap3 100 gives
	''' 250). If all three are zero, Total keeps whatever value it already had. That Total is then
	''' added to PGR1, so running this twice in one calculation counts it twice.
	''' </summary>
	Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

           Try
               With mCONCEPTOS
                   If .Item("50").Cap1 <> 0 Then
                       .Item("50").Total = .Item("50").Cap1
                   ElseIf .Item("50").Cap2 <> 0 Then
                       .Item("50").Total = .Item("50").Cap2
                   ElseIf .Item("50").Cap3 <> 0 Then
                       .Item("50").Total = .Item("50").Cap3
                   End If

                   ' PGR1 is accumulated, not assigned, so it gathers every earning added before
                   ' the tax routines read it as their base.
                   .Item("PGR1").Total += .Item("50").Total
                   ' With Exento forced to zero, Gravado always equals Total, so the whole amount
                   ' is treated as taxable.
                   .Item("50").Exento = 0.0
                   .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
               End With

           Catch ex1 As Exception
               ' Any exception, including one from a concept lookup, ends the method here; values
               ' already written to the collection stay.
               MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex1.Message)
           End Try

       End Function

       ''' <summary>
       ''' Same pattern as concept 50, applied to 56B: first nonzero Cap value becomes Total, which
       ''' is added to PGR1 and is fully Gravado. The annual, balance and overtime collections are
       ''' accepted but not read.
       ''' </summary>
       Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

           Try
               With mCONCEPTOS

                   If .Item("56B").Cap1 <> 0 Then
                       .Item("56B").Total = .Item("56B").Cap1
                   ElseIf .Item("56B").Cap2 <> 0 Then
                       .Item("56B").Total = .Item("56B").Cap2
                   ElseIf .Item("56B").Cap3 <> 0 Then
                       .Item("56B").Total = .Item("56B").Cap3
                   End If

                   ' Accumulates into PGR1 like concept 50; a second call adds the amount again.
                   .Item("PGR1").Total += .Item("56B").Total
                   .Item("56B").Exento = 0.0
                   .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
               End With

           Catch ex1 As Exception
               MessageBox.Show("p_56B_RembolsoInfonavit : " & ex1.Message)
           End Try

       End Function

       ''' <summary>
       ''' Computes 51B as the tax attributable to concepts 31 and 31A when their Reglamento is 86.
       ''' For each concept, the amount is spread to a monthly share (amount / 365 * 30.4). The tax
       ''' on salary base plus that share, minus the tax on the salary base alone, gives a marginal
       ''' rate per unit of share, and that rate is applied to the full amount. Example: amount 3650
       ''' gives share 304; if tax rises from 1000 to 1060, rate = 60/304 ≈ 0.1974 and the result is
       ''' about 720.39.
       ''' </summary>
       Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
           Dim mCON As CLS_COLLECTION_CONCEPTOS
           Dim mDIASDELMES As Double
           Dim mBaseISPT As Double
           Dim mPTU_Exento_P As Double
           Dim mPTU_Gravado As Double
           Dim mISPT_Exento As Double
           Dim mISPT_Gravado_Y_Exento As Double
           Dim mBase_P As Double
           Dim mBase_Gravada_y_Exenta As Double
           Dim mTasa_P As Double
           Dim mISPT_P_Exento As Double
           Dim mProvision As Double
           Dim mTOTAL_P As Double
           Dim mIMPUESTOS_P As CLS_IMPUESTOS
           Dim mIMPUESTOS_P_PTU As CLS_IMPUESTOS
           Dim mIMPUESTOS_P_GRA As CLS_IMPUESTOS

           mIMPUESTOS_P = New CLS_IMPUESTOS
           mIMPUESTOS_P_PTU = New CLS_IMPUESTOS
           mIMPUESTOS_P_GRA = New CLS_IMPUESTOS

           Try

               mCON = mCONCEPTOS
               mDIASDELMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

               ' The salary base is always 30 daily salaries, whatever the length of the month.
               mBaseISPT = mTRABAJADOR.SueldoDiario * 30

               mTOTAL_P = 0.0

               ' This baseline tax on the salary alone is computed once and reused as the
               ' subtrahend for both concept blocks.
               mIMPUESTOS_P.CalculoReglamento113SinSubsEmp_(mBaseISPT)

               ' CALCULA EL PTU 
               If mCON.Item("31").Reglamento = 86 Then

                   ' For 31, the amount used is Total minus the EX31 Total; the 31A block below
                   ' uses its Total with nothing subtracted.
                   mPTU_Exento_P = mCON.Item("31").Total - mCON.Item("EX31").Total
                   ' Monthly share of the annual amount; an amount of 0 gives a share of 0, which
                   ' the guard below uses to avoid dividing by zero.
                   mPTU_Gravado = mPTU_Exento_P / 365 * 30.4
                   mBase_P = mBaseISPT + mPTU_Gravado
                   mIMPUESTOS_P_PTU.CalculoReglamento113SinSubsEmp_(mBase_P)
                   ' Marginal tax caused only by the added share, since the salary base is the
                   ' same in both calculations.
                   mISPT_Gravado_Y_Exento = mIMPUESTOS_P_PTU.ISPT - mIMPUESTOS_P.ISPT
                   ' The share is zero only when the amount is zero, so skipping the division adds
                   ' nothing either way.
                   If mPTU_Gravado <> 0 Then
                       mTasa_P = mISPT_Gravado_Y_Exento / mPTU_Gravado
                       mTOTAL_P += mPTU_Exento_P * mTasa_P
                   Else
                       mTOTAL_P += 0.0
                   End If

               Else
                   mTOTAL_P += 0.0
               End If

               'CALCULA EL REMANENTE 
               If mCON.Item("31A").Reglamento = 86 Then     'REM1
                   ' Same marginal-rate steps as for 31, with the same mIMPUESTOS_P_PTU object
                   ' recomputed on the new base before its ISPT is read.
                   mPTU_Exento_P = mCON.Item("31A").Total
                   mPTU_Gravado = mPTU_Exento_P / 365 * 30.4
                   mBase_P = mBaseISPT + mPTU_Gravado
                   mIMPUESTOS_P_PTU.CalculoReglamento113SinSubsEmp_(mBase_P)
                   mISPT_Gravado_Y_Exento = mIMPUESTOS_P_PTU.ISPT - mIMPUESTOS_P.ISPT
                   If mPTU_Gravado <> 0 Then
                       mTasa_P = mISPT_Gravado_Y_Exento / mPTU_Gravado
                       mTOTAL_P += mPTU_Exento_P * mTasa_P
                   Else
                       mTOTAL_P += 0.0
                   End If
               Else
                   mTOTAL_P += 0.0
               End If

               ' 51B is overwritten with the sum of both blocks, so any earlier 51B value is
               ' replaced; with neither concept under Reglamento 86 it becomes 0.
               mCON.Item("51B").Total = mTOTAL_P

           Catch ex As Exception
               MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Tax from a named table: PGR1 is the base, and IMP1 and CRED come from the tax and subsidy
       ''' lookups on table Tabla_Ispt. The net IMP1 minus CRED goes to 51 if positive, otherwise to
       ''' 51A, for example IMP1 500 and CRED 620 give 51 = 0 and 51A = -120. Captured 51 or 51A
       ''' values then replace the computed split.
       ''' </summary>
       Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

           Dim mCON As CLS_COLLECTION_CONCEPTOS
           Dim mTRA As CLS_TRABAJADORc

           Try
               mTRA = mTRABAJADOR
               mCON = mCONCEPTOS

               Dim mBase_P As Double
               Dim mISPT_P As Double
               Dim mSUBS_P As Double
               Dim mISPT_NETO As Double

               mBase_P = mCON.Item("PGR1").Total

               mISPT_P = 0.0
               mSUBS_P = 0.0

               ' A base of zero or less skips both lookups, so IMP1, CRED and the net all end up
               ' 0.
               If mBase_P > 0.0 Then
                   ' The table name is trimmed before lookup, so padded names from the period
                   ' still match.
                   mISPT_P = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBase_P)
                   mSUBS_P = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mBase_P)
               End If

               mCON.Item("IMP1").Total = mISPT_P
               mCON.Item("CRED").Total = mSUBS_P

               'CALCULA NETO EN IMPUESTO 
               mISPT_NETO = mCON.Item("IMP1").Total - mCON.Item("CRED").Total
               ' A net of exactly 0 clears both 51 and 51A.
               If mISPT_NETO > 0.0 Then
                   mCON.Item("51").Total = mISPT_NETO
                   mCON.Item("51A").Total = 0.0
               Else
                   mCON.Item("51").Total = 0.0
                   mCON.Item("51A").Total = mISPT_NETO
               End If

               ' A captured 51 clears 51A first. If all three Cap values are zero, 51 keeps the
               ' computed net.
               If mCON.Item("51").Capturado Then
                   mCON.Item("51A").Total = 0.0
                   If mCON.Item("51").Cap1 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap1
                   ElseIf mCON.Item("51").Cap2 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap2
                   ElseIf mCON.Item("51").Cap3 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap3
                   End If
               End If

               ' This check runs last, so when both 51 and 51A are captured, 51A wins and 51 ends
               ' at 0.
               If mCON.Item("51A").Capturado Then
                   mCON.Item("51").Total = 0.0
                   If mCON.Item("51A").Cap1 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap1
                   ElseIf mCON.Item("51A").Cap2 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap2
                   ElseIf mCON.Item("51A").Cap3 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap3
                   End If
               End If

           Catch ex As Exception
               MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRA.Clave.Trim & "): " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Monthly tax prorated by days. The base is the month's PGR1 (accumulated plus current),
       ''' taken as is at month end and scaled to DiasProyecta days otherwise. IMP1 comes from table
       ''' 113 and CRED from the fixed amount of table 115, each either reduced by what was already
       ''' booked this month (month end) or prorated to the days paid. The net becomes 51 or 51A; a
       ''' negative IMP1 is moved to 800.
       ''' </summary>
       Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

           Dim mCON As CLS_COLLECTION_CONCEPTOS
           Dim mPER As CLS_PERIODO
           Dim mMan As CLS_COLLECTION_CONCEPTOS
           Dim mTRA As CLS_TRABAJADORc

           Try
               mTRA = mTRABAJADOR
               mCON = mCONCEPTOS
               mPER = mPERIODO
               mMan = mANUALES

               Dim mBase_P As Double
               Dim mLimInf_P As Double
               Dim mCouta_P As Double
               Dim mExcedente_P As Double
               Dim mISPT_P As Double
               Dim mSUBS_P As Double
               Dim mCRED_P As Double
               Dim mISPT_NETO As Double
               Dim mDiasPago_P As Double
               Dim mDiasAcumulados_P As Double
               Dim mDiasTranscurridos_P As Double
               Dim mDiasMes_P As Double

               Dim mTABLA_113 As CLS_TABLAS_IMPUESTOS
               Dim mTABLA_114 As CLS_TABLAS_IMPUESTOS
               Dim mTABLA_115 As CLS_TABLAS_IMPUESTOS

               ' DiasProyecta from the global parameters is the month length used both to scale
               ' the base and to prorate tax and credit.
               mDiasMes_P = gPARAMS02.DiasProyecta

               ' Days paid in this run are the sum of five day concepts.
               mDiasPago_P = mCON.Item("DVIG").Total + mCON.Item("DPEND").Total + mCON.Item("DVAC").Total + mCON.Item("DIASC").Total + mCON.Item("SEPD").Total
               ' The month's earlier days count only DVIG, DPEND and DVAC from the annual
               ' collection, not DIASC or SEPD.
               mDiasAcumulados_P = mMan.Item("DVIG").AcumuladoMensual + mMan.Item("DPEND").AcumuladoMensual + mMan.Item("DVAC").AcumuladoMensual
               mDiasTranscurridos_P = mDiasPago_P + mDiasAcumulados_P

               ' Only a positive PGR1 computes tax; otherwise IMP1, SUBS and CRED are zeroed and
               ' the net below is 0.
               If mCON.Item("PGR1").Total > 0 Then

                   If mPER.IsMesFin Then
                       mBase_P = IIf(mDiasPago_P > 0, mMan.Item("PGR1").AcumuladoMensual + mCON.Item("PGR1").Total, 0)
                   Else
                       ' Example: nothing accumulated, PGR1 4500 over 15 days, DiasProyecta 30.4
                       ' gives a monthly base of 4500 / 15 * 30.4 = 9120.
                       mBase_P = IIf(mDiasPago_P > 0, (mMan.Item("PGR1").AcumuladoMensual + mCON.Item("PGR1").Total) / mDiasPago_P * mDiasMes_P, 0)
                   End If
                   ' A captured PGR1 replaces both the Total and the base directly, so the
                   ' captured amount is used as the monthly base without the day scaling above.
                   If mCON.Item("PGR1").Cap1 <> 0.0 Then
                       mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                       mBase_P = mCON.Item("PGR1").Total
                   ElseIf mCON.Item("PGR1").Cap2 <> 0.0 Then
                       mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap2
                       mBase_P = mCON.Item("PGR1").Total
                   ElseIf mCON.Item("PGR1").Cap3 <> 0.0 Then
                       mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap3
                       mBase_P = mCON.Item("PGR1").Total
                   End If

                   mTABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase_P)
                   mTABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase_P)
                   mTABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase_P)
                   ' Table 113 gives lower limit, fixed fee and a percentage applied to the excess
                   ' over the limit. Example: base 9120, limit 8000, 20 percent, fee 900 gives
                   ' 1120 * 0.20 + 900 = 1124.
                   mLimInf_P = mTABLA_113.LimiteInferior
                   mCouta_P = mTABLA_113.CuotaFija
                   mExcedente_P = mTABLA_113.Excedente / 100
                   mISPT_P = ((mBase_P - mLimInf_P) * mExcedente_P) + mCouta_P
                   ' At month end, the month's tax minus IMP1 already booked gives this run's
                   ' share; otherwise the monthly tax is prorated, for example 1124 / 30.4 * 15 ≈
                   ' 554.61.
                   If mPER.IsMesFin Then
                       mISPT_P = mISPT_P - mMan.Item("IMP1").AcumuladoMensual
                   Else
                       mISPT_P = (mISPT_P / mDiasMes_P) * mDiasPago_P
                   End If

                   mCON.Item("IMP1").Total = mISPT_P
                   ' The IMP1 override applies only when IMP1 is flagged Capturado, and then the
                   ' first nonzero Cap value wins.
                   If mCON.Item("IMP1").Capturado Then
                       If mCON.Item("IMP1").Cap1 <> 0.0 Then
                           mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                       ElseIf mCON.Item("IMP1").Cap2 <> 0.0 Then
                           mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap2
                       ElseIf mCON.Item("IMP1").Cap3 <> 0.0 Then
                           mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap3
                       End If
                   End If

                   ' SUBS is always zero on this path, so the net is effectively IMP1 minus CRED.
                   mCON.Item("SUBS").Total = 0

                   ' The credit is table 115's fixed amount for the same base, treated like IMP1:
                   ' month end subtracts CRED already booked, other runs prorate by days.
                   mCRED_P = mTABLA_115.CuotaFija
                   If mPER.IsMesFin Then
                       mCRED_P = mCRED_P - mMan.Item("CRED").AcumuladoMensual
                   Else
                       mCRED_P = (mCRED_P / mDiasMes_P) * mDiasPago_P
                   End If

                   mCON.Item("CRED").Total = mCRED_P
                   ' Unlike IMP1, the CRED override applies whenever a Cap value is nonzero,
                   ' without checking Capturado.
                   If mCON.Item("CRED").Cap1 <> 0.0 Then
                       mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
                   ElseIf mCON.Item("CRED").Cap2 <> 0.0 Then
                       mCON.Item("CRED").Total = mCON.Item("CRED").Cap2
                   ElseIf mCON.Item("CRED").Cap3 <> 0.0 Then
                       mCON.Item("CRED").Total = mCON.Item("CRED").Cap3
                   End If
               Else

                   ' SI NO HAY PERCEPCIONS SI ACTIVA
                   mCON.Item("IMP1").Total = 0.0
                   mCON.Item("SUBS").Total = 0.0
                   mCON.Item("CRED").Total = 0.0
               End If

               'CALCULA NETO EN IMPUESTO 
               Dim mDiferencia As Double
               ' The net is IMP1 minus SUBS and CRED; on both branches above, SUBS is 0 by this
               ' point.
               mDiferencia = (mCON.Item("IMP1").Total) - (mCON.Item("SUBS").Total + mCON.Item("CRED").Total)
               ' A net of exactly 0 clears both 51 and 51A.
               If mDiferencia > 0.0 Then
                   mCON.Item("51").Total = mDiferencia
                   mCON.Item("51A").Total = 0.0
               Else
                   mCON.Item("51").Total = 0.0
                   mCON.Item("51A").Total = mDiferencia
               End If


               ' At month end a negative 51A is scaled by elapsed days over DiasProyecta, for
               ' example -200 with 15 of 30 days gives -100.
               If mPER.IsMesFin And mCON.Item("51A").Total < 0.0 Then
                   mCON.Item("51A").Total = (mCON.Item("51A").Total / mDiasMes_P) * mDiasTranscurridos_P
               End If

               ' A negative IMP1, for example from subtracting more than the month's tax at month
               ' end, is moved to 800 as a positive amount (-35 gives 35), and both 51 and 51A are
               ' cleared.
               If mCON.Item("IMP1").Total < 0.0 Then
                   mCON.Item("800").Total = mCON.Item("IMP1").Total * -1
                   mCON.Item("51").Total = 0.0
                   mCON.Item("51A").Total = 0.0
               End If

               ' Captured 51 clears 51A; this runs after the 800 step, so a captured value can
               ' restore 51 even when IMP1 was negative.
               If mCON.Item("51").Capturado Then
                   mCON.Item("51A").Total = 0.0
                   If mCON.Item("51").Cap1 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap1
                   ElseIf mCON.Item("51").Cap2 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap2
                   ElseIf mCON.Item("51").Cap3 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap3
                   End If
               End If

               ' Runs after the 51 override, so a captured 51A clears 51 and takes precedence.
               If mCON.Item("51A").Capturado Then
                   mCON.Item("51").Total = 0.0
                   If mCON.Item("51A").Cap1 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap1
                   ElseIf mCON.Item("51A").Cap2 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap2
                   ElseIf mCON.Item("51A").Cap3 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap3
                   End If
               End If
           Catch ex As Exception
               MessageBox.Show("d_51_ISR_ (" & mTRA.Clave.Trim & "): " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Projects the month from the remaining pay runs. The current PGR1 is multiplied by the
       ''' runs left, including this one, and added to what was already accumulated. Monthly tax and
       ''' credit on that projected base, minus what was already booked, are then spread evenly over
       ''' the runs left. Example: 4 runs, current run 2, PGR1 2000 each gives 3 runs left and a
       ''' base of 2000 * 3 + 2000 = 8000.
       ''' </summary>
       Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

           Dim mCON As CLS_COLLECTION_CONCEPTOS
           Dim mPER As CLS_PERIODO
           Dim mMan As CLS_COLLECTION_CONCEPTOS
           Dim mTRA As CLS_TRABAJADORc

           Try
               mTRA = mTRABAJADOR
               mCON = mCONCEPTOS
               mPER = mPERIODO
               mMan = mANUALES

               Dim mBase_P As Double
               Dim mLimInf_P As Double
               Dim mCouta_P As Double
               Dim mExcedente_P As Double
               Dim mISPT_P As Double
               Dim mSUBS_P As Double
               Dim mCRED_P As Double
               Dim mISPT_NETO As Double
               Dim mSecuencias As Integer
               Dim mTABLA_113 As CLS_TABLAS_IMPUESTOS
               Dim mTABLA_114 As CLS_TABLAS_IMPUESTOS
               Dim mTABLA_115 As CLS_TABLAS_IMPUESTOS

               ' Runs left including the current one; a current sequence past the month's count is
               ' clamped to 1 so the divisions below never use 0 or a negative count.
               mSecuencias = (mPER.SecuenciasMes - mPER.SecuenciaActual) + 1
               If mSecuencias <= 0 Then mSecuencias = 1

               ' A captured PGR1 takes Cap1 only, even if Cap1 is 0, and that amount is used
               ' directly as the projected base. A zero Cap1 then sends the method to the zeroing
               ' branch below.
               If mCON.Item("PGR1").Capturado Then
                   mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                   mBase_P = mCON.Item("PGR1").Total
               Else
                   mBase_P = (mCON.Item("PGR1").Total * mSecuencias) + mMan.Item("PGR1").AcumuladoMensual
               End If

               If mCON.Item("PGR1").Total > 0.0 Then

                   mTABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase_P)
                   mTABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase_P)
                   mTABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase_P)

                   ' ISPT
                   If mCON.Item("IMP1").Capturado Then
                       mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                   Else
                       mLimInf_P = mTABLA_113.LimiteInferior
                       mCouta_P = mTABLA_113.CuotaFija
                       mExcedente_P = mTABLA_113.Excedente / 100
                       mISPT_P = ((mBase_P - mLimInf_P) * mExcedente_P) + mCouta_P
                       ' Tax on the projected month minus IMP1 already booked this month is the
                       ' amount still to withhold.
                       mCON.Item("IMP1").Total = mISPT_P - mMan.Item("IMP1").AcumuladoMensual
                   End If

                   ' CREDITO
                   If mCON.Item("CRED").Capturado Then
                       mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
                   Else
                       mCRED_P = mTABLA_115.CuotaFija
                       ' Same as IMP1: the month's credit minus CRED already booked is what
                       ' remains to grant.
                       mCON.Item("CRED").Total = mCRED_P - mMan.Item("CRED").AcumuladoMensual
                   End If

                   ' Spreads the remainder over the runs left, for example 900 left over 3 runs
                   ' gives 300 in this run.
                   mCON.Item("IMP1").Total = mCON.Item("IMP1").Total / mSecuencias
                   mCON.Item("CRED").Total = mCON.Item("CRED").Total / mSecuencias


               Else

                   ' SI NO HAY PERCEPCIONS SI ACTIVA
                   mCON.Item("IMP1").Total = 0.0
                   mCON.Item("CRED").Total = 0.0
                   mCON.Item("SUBS").Total = 0.0
               End If

               'CALCULA NETO EN IMPUESTO 
               mISPT_NETO = mCON.Item("IMP1").Total - (mCON.Item("CRED").Total)
               ' Positive net goes to 51; zero or negative goes to 51A. This method has no 800
               ' step for a negative IMP1.
               If mISPT_NETO > 0.0 Then
                   mCON.Item("51").Total = mISPT_NETO
                   mCON.Item("51A").Total = 0.0
               Else
                   mCON.Item("51").Total = 0.0
                   mCON.Item("51A").Total = mISPT_NETO
               End If

               ' A captured 51 clears 51A after applying its Cap values; a captured 51A below then
               ' clears 51, so 51A wins if both are flagged.
               If mCON.Item("51").Capturado Then
                   If mCON.Item("51").Cap1 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap1
                   ElseIf mCON.Item("51").Cap2 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap2
                   ElseIf mCON.Item("51").Cap3 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap3
                   End If
                   mCON.Item("51A").Total = 0.0
               End If

               If mCON.Item("51A").Capturado Then
                   If mCON.Item("51A").Cap1 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap1
                   ElseIf mCON.Item("51A").Cap2 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap2
                   ElseIf mCON.Item("51A").Cap3 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap3
                   End If
                   mCON.Item("51").Total = 0.0
               End If

           Catch ex As Exception
               MessageBox.Show("d_51_ISPT_Proyecta (" & mTRA.Clave.Trim & "): " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Projects the month by days for weekly or fortnightly runs. The base is current plus
       ''' accumulated PGR1, plus the daily salary times the days in later runs. Tax and credit on
       ''' that base are then prorated to this run's days, or taken as the month's amount minus what
       ''' was already booked at month end. Between month ends, a negative net is absorbed by
       ''' lowering CRED to IMP1; at month end a negative 51A is prorated by days worked.
       ''' </summary>
       Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

           Dim mCON As CLS_COLLECTION_CONCEPTOS
           Dim mPER As CLS_PERIODO
           Dim mMan As CLS_COLLECTION_CONCEPTOS
           Dim mTRA As CLS_TRABAJADORc

           Try
               mTRA = mTRABAJADOR
               mCON = mCONCEPTOS
               mPER = mPERIODO
               mMan = mANUALES

               Dim mBase_P As Double
               Dim mLimInf_P As Double
               Dim mCouta_P As Double
               Dim mExcedente_P As Double
               Dim mISPT_P As Double
               Dim mSUBS_P As Double
               Dim mCRED_P As Double
               Dim mISPT_NETO As Double
               Dim mSecuencias As Double
               Dim mDiasPago_P As Double
               Dim mDiasTranscurridos_P As Integer
               Dim mDiasMes_P As Double
               Dim mTABLA_113 As CLS_TABLAS_IMPUESTOS
               Dim mTABLA_114 As CLS_TABLAS_IMPUESTOS
               Dim mTABLA_115 As CLS_TABLAS_IMPUESTOS

               ' Runs left including this one, clamped to at least 1; for example 4 runs at
               ' current run 2 gives 3.
               mSecuencias = (mPER.SecuenciasMes - mPER.SecuenciaActual) + 1
               If mSecuencias <= 0 Then mSecuencias = 1

               Dim mDiasPeriodo_P As Integer
               Dim mDiasPagoAcumulado_P As Double
               Dim mDiasTransc_P As Double
               Dim mDiasEnMes_P As Integer

               ' Any Categoria other than SEMANAL is treated as 15 days per run here.
               mDiasPeriodo_P = IIf(mPER.Categoria = "SEMANAL", 7, 15)

               ' Days in later runs: none at month end, otherwise runs left times period days
               ' minus this run. Example: weekly with 3 runs left gives 21 - 7 = 14.
               mDiasTransc_P = IIf(mPER.IsMesFin, 0, mSecuencias * mDiasPeriodo_P)
               If mDiasTransc_P > 0 Then
                   mDiasTransc_P = mDiasTransc_P - mDiasPeriodo_P
               End If
               ' Days from this run to month end, used as the proration divisor; outside month end
               ' it is at least one period since runs left is at least 1, for example 21 above.
               mDiasPagoAcumulado_P = IIf(mPER.IsMesFin, 0, mSecuencias * mDiasPeriodo_P)
               ' Nominal days in the month, runs in the month times period days (4 weekly runs
               ' give 28); used only for month-end scaling of 51A.
               mDiasEnMes_P = mPER.SecuenciasMes * mDiasPeriodo_P

               mDiasPago_P = mCON.Item("DVIG").Total + mCON.Item("SEPD").Total + mCON.Item("DVAC").Total
               ' CInt rounds to the nearest whole number, with halves going to the even integer,
               ' so fractional day totals are rounded before the zero-days checks.
               mDiasTranscurridos_P = CInt(mDiasPago_P + mMan.Item("DVIG").AcumuladoMensual + mMan.Item("SEPD").AcumuladoMensual + mMan.Item("DVAC").AcumuladoMensual)

               If mCON.Item("PGR1").Capturado Then
                   mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                   mBase_P = mCON.Item("PGR1").Total
               Else
                   ' Future runs are projected at the daily salary. Example: current 1400,
                   ' accumulated 1400, daily salary 200 and 14 days left gives 1400 + 1400 + 2800
                   ' = 5600.
                   mBase_P = (mCON.Item("PGR1").Total + mMan.Item("PGR1").AcumuladoMensual) + (mTRA.SueldoDiario * mDiasTransc_P)
               End If

               If mCON.Item("PGR1").Total > 0.0 Then

                   mTABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase_P)
                   mTABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase_P)
                   mTABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase_P)

                   ' ISPT
                   If mCON.Item("IMP1").Capturado Then
                       mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                   Else
                       mLimInf_P = mTABLA_113.LimiteInferior
                       mCouta_P = mTABLA_113.CuotaFija
                       mExcedente_P = mTABLA_113.Excedente / 100
                       mISPT_P = ((mBase_P - mLimInf_P) * mExcedente_P) + mCouta_P
                       ' Tax is assigned only for SEMANAL and QUINCENAL; for any other Categoria
                       ' neither block runs, so IMP1 keeps the Total it already had. When elapsed
                       ' plus paid days is 0, IMP1 is set to 0.
                       If mPER.Categoria = "SEMANAL" Then
                           If mPER.IsMesFin Then
                               If mDiasTranscurridos_P + mDiasPago_P = 0 Then
                                   mCON.Item("IMP1").Total = 0.0
                               Else
                                   mCON.Item("IMP1").Total = (mISPT_P - mMan.Item("IMP1").AcumuladoMensual)
                               End If
                           Else
                               If (mDiasTranscurridos_P + mDiasPago_P) = 0 Then
                                   mCON.Item("IMP1").Total = 0.0
                               Else
                                   ' Weekly between month ends: the remaining tax is spread by
                                   ' days, for example (600 - 150) / 21 * 7 = 150.
                                   mCON.Item("IMP1").Total = ((mISPT_P - mMan.Item("IMP1").AcumuladoMensual) / mDiasPagoAcumulado_P) * mDiasPago_P
                               End If
                           End If
                       End If
                       If mPER.Categoria = "QUINCENAL" Then
                           If mPER.IsMesFin Then
                               If (mDiasTranscurridos_P + mDiasPago_P) = 0 Then
                                   mCON.Item("IMP1").Total = 0.0
                               Else
                                   mCON.Item("IMP1").Total = (mISPT_P - mMan.Item("IMP1").AcumuladoMensual)
                               End If
                           Else
                               If (mDiasTranscurridos_P + mDiasPago_P) = 0 Then
                                   mCON.Item("IMP1").Total = 0.0
                               Else
                                   ' Fortnightly between month ends prorates the whole monthly tax
                                   ' without subtracting IMP1 already booked, unlike the weekly
                                   ' branch.
                                   mCON.Item("IMP1").Total = (mISPT_P / mDiasPagoAcumulado_P) * mDiasPago_P
                               End If
                           End If
                       End If
                   End If

                   ' CREDITO
                   If mCON.Item("CRED").Capturado Then
                       mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
                   Else
                       mCRED_P = mTABLA_115.CuotaFija
                       ' A zero fixed credit for the projected base takes the else branch: any
                       ' credit already booked this month is reversed by a negative CRED.
                       If mCRED_P > 0.0 Then
                           If mPER.Categoria = "SEMANAL" Then
                               If mPER.IsMesFin Then
                                   If (mDiasTranscurridos_P + mDiasPago_P) = 0 Then
                                       mCON.Item("CRED").Total = 0.0
                                   Else
                                       mCON.Item("CRED").Total = (mCRED_P - mMan.Item("CRED").AcumuladoMensual)
                                   End If
                               Else
                                   If (mDiasTranscurridos_P + mDiasPago_P) = 0 Then
                                       mCON.Item("CRED").Total = 0.0
                                   Else
                                       ' Weekly credit between month ends follows the same
                                       ' remaining-amount proration as weekly tax.
                                       mCON.Item("CRED").Total = ((mCRED_P - mMan.Item("CRED").AcumuladoMensual) / mDiasPagoAcumulado_P) * mDiasPago_P
                                   End If
                               End If
                           End If
                           If mPER.Categoria = "QUINCENAL" Then
                               If mPER.IsMesFin Then
                                   If (mDiasTranscurridos_P + mDiasPago_P) = 0 Then
                                       mCON.Item("CRED").Total = 0.0
                                   Else
                                       mCON.Item("CRED").Total = (mCRED_P - mMan.Item("CRED").AcumuladoMensual)
                                   End If
                               Else
                                   If (mDiasTranscurridos_P + mDiasPago_P) = 0 Then
                                       mCON.Item("CRED").Total = 0.0
                                   Else
                                       ' Fortnightly credit between month ends, like fortnightly
                                       ' tax, prorates the whole monthly credit without
                                       ' subtracting what was booked.
                                       mCON.Item("CRED").Total = (mCRED_P / mDiasPagoAcumulado_P) * mDiasPago_P
                                   End If
                               End If
                           End If
                       Else
                           mCON.Item("CRED").Total = 0.0
                           If mMan.Item("CRED").AcumuladoMensual > 0.0 Then
                               mCON.Item("CRED").Total = mMan.Item("CRED").AcumuladoMensual * -1
                           End If
                       End If
                   End If

               Else

                   ' SI NO HAY PERCEPCIONS SI ACTIVA
                   mCON.Item("IMP1").Total = 0.0
                   mCON.Item("CRED").Total = 0.0

               End If

               'CALCULA NETO EN IMPUESTO 
               mISPT_NETO = mCON.Item("IMP1").Total - (mCON.Item("CRED").Total)
               If mISPT_NETO > 0.0 Then
                   mCON.Item("51").Total = mISPT_NETO
                   mCON.Item("51A").Total = 0.0
               Else
                   mCON.Item("51").Total = 0.0
                   mCON.Item("51A").Total = mISPT_NETO
               End If

               ' Between month ends a negative net is not paid out: 51 and 51A are cleared and
               ' CRED is lowered to equal IMP1. Example: IMP1 80 and CRED 120 give CRED 80 and a
               ' net of 0.
               If Not mPER.IsMesFin And Not mCON.Item("51A").Total = 0.0 Then
                   mCON.Item("51").Total = 0.0
                   mCON.Item("51A").Total = 0.0
                   mCON.Item("CRED").Total = mCON.Item("IMP1").Total
               End If

               ' At month end a negative 51A is scaled by days worked over nominal month days,
               ' counting DVIG and SEPD but not DVAC from earlier runs. Example: -280 over 28 days
               ' with 21 worked gives -210.
               If mPER.IsMesFin And mCON.Item("51A").Total < 0.0 Then
                   mCON.Item("51A").Total = (mCON.Item("51A").Total / mDiasEnMes_P) * (mMan.Item("DVIG").AcumuladoMensual + mMan.Item("SEPD").AcumuladoMensual + mDiasPago_P)
               End If

               ' Captured 51 replaces the computed value and clears 51A; the 51A block after it
               ' clears 51, so 51A wins when both are captured.
               If mCON.Item("51").Capturado Then
                   If mCON.Item("51").Cap1 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap1
                   ElseIf mCON.Item("51").Cap2 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap2
                   ElseIf mCON.Item("51").Cap3 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap3
                   End If
                   mCON.Item("51A").Total = 0.0
               End If

               If mCON.Item("51A").Capturado Then
                   If mCON.Item("51A").Cap1 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap1
                   ElseIf mCON.Item("51A").Cap2 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap2
                   ElseIf mCON.Item("51A").Cap3 <> 0.0 Then
                       mCON.Item("51A").Total = mCON.Item("51A").Cap3
                   End If
                   mCON.Item("51").Total = 0.0
               End If

           Catch ex As Exception
               MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTRA.Clave.Trim & "): " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Monthly tax with subsidy using a fixed month of 30.4166 days. PGR1 per paid day is scaled
       ''' to a monthly base, and IMP1 comes from table 113 prorated to the days paid. SUBS and SUBN
       ''' come from table 114 combined with table 113's rate and the global subsidy factor, and
       ''' CRED comes from table 115's fixed amount. The net IMP1 minus SUBS and CRED is split into
       ''' 51 or 51A.
       ''' </summary>
       Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

           Dim mCON As CLS_COLLECTION_CONCEPTOS
           Dim mTRA As CLS_TRABAJADORc

           Try
               mTRA = mTRABAJADOR
               mCON = mCONCEPTOS

               Dim mBase_P As Double
               Dim mLimInf_P As Double
               Dim mCouta_P As Double
               Dim mExcedente_P As Double
               Dim mISPT_P As Double
               Dim mSUBS_P As Double
               Dim mCRED_P As Double
               Dim mISPT_NETO As Double
               Dim mDiasPago_P As Double
               Dim mDiasTranscurridos_P As Double
               Dim mDiasMes_P As Double
               Dim mTABLA_113 As CLS_TABLAS_IMPUESTOS
               Dim mTABLA_114 As CLS_TABLAS_IMPUESTOS
               Dim mTABLA_115 As CLS_TABLAS_IMPUESTOS

               mDiasMes_P = gPARAMS02.DiasProyecta
               ' This constant replaces the parameter read just above, so the parameter has no
               ' effect on the result.
               mDiasMes_P = 30.4166

               ' Days paid here are DNOM plus DPEND, a different set of day concepts from the
               ' other tax routines.
               mDiasPago_P = mCON.Item("DNOM").Total + mCON.Item("DPEND").Total
               ' Despite its name, this holds the monthly base: PGR1 / days paid * 30.4166, for
               ' example 3000 over 15 days gives about 6083.32. As with any IIf, the division is
               ' evaluated even when the days are 0.
               mDiasTranscurridos_P = IIf(mDiasPago_P > 0, (mCON.Item("PGR1").Total / mDiasPago_P) * mDiasMes_P, 0)


               ' A captured PGR1 replaces the Total and the monthly base is rescaled from it,
               ' unlike d_51_ISPT_, where a captured amount is used as the base directly. There is
               ' no check for a positive base, so a zero base is still looked up.
               If mCON.Item("PGR1").Cap1 <> 0.0 Then
                   mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                   mDiasTranscurridos_P = IIf(mDiasPago_P > 0, (mCON.Item("PGR1").Total / mDiasPago_P) * mDiasMes_P, 0)
               ElseIf mCON.Item("PGR1").Cap2 <> 0.0 Then
                   mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap2
                   mDiasTranscurridos_P = IIf(mDiasPago_P > 0, (mCON.Item("PGR1").Total / mDiasPago_P) * mDiasMes_P, 0)
               ElseIf mCON.Item("PGR1").Cap3 <> 0.0 Then
                   mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap3
                   mDiasTranscurridos_P = IIf(mDiasPago_P > 0, (mCON.Item("PGR1").Total / mDiasPago_P) * mDiasMes_P, 0)
               End If
               mBase_P = mDiasTranscurridos_P
               mTABLA_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBase_P)
               mTABLA_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBase_P)
               mTABLA_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBase_P)
               mLimInf_P = mTABLA_113.LimiteInferior
               mCouta_P = mTABLA_113.CuotaFija
               mExcedente_P = mTABLA_113.Excedente / 100
               mISPT_P = (((mBase_P - mLimInf_P) * mExcedente_P) + mCouta_P)
               ' The monthly tax is prorated to the days paid, for example 1124 / 30.4166 * 15 ≈
               ' 554.3.
               mCON.Item("IMP1").Total = (mISPT_P / mDiasMes_P) * mDiasPago_P

               ' CALCULAR EL ISPT Y SUBSIDIO DE LA TABLA ANUAL (114)
               If mCON.Item("IMP1").Capturado Then
                   If mCON.Item("IMP1").Cap1 <> 0.0 Then
                       mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
                   ElseIf mCON.Item("IMP1").Cap2 <> 0.0 Then
                       mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap2
                   ElseIf mCON.Item("IMP1").Cap3 <> 0.0 Then
                       mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap3
                   End If
               End If

               Dim mSALDO_P As Double
               Dim mISPT_NETO_P As Double
               Dim mExcedente114_P As Double
               mLimInf_P = mTABLA_114.LimiteInferior
               mCouta_P = mTABLA_114.CuotaFija
               mExcedente114_P = mTABLA_114.Excedente / 100
               ' Uses table 114's limit and fee, but multiplies the excess by both table 113's
               ' rate and table 114's rate before adding the fee.
               mISPT_P = ((mBase_P - mLimInf_P) * mExcedente_P * mExcedente114_P) + mCouta_P
               ' The subsidy is that amount times the global FactorSubcidio, prorated to days paid
               ' for SUBS.
               mSUBS_P = mISPT_P * gPARAMS02.FactorSubcidio
               mCON.Item("SUBS").Total = (mSUBS_P / mDiasMes_P) * mDiasPago_P

               ' The same table-114 amount minus the subsidy, prorated the same way, is stored in
               ' SUBN; SUBN is not part of the net below.
               mSALDO_P = ((mBase_P - mLimInf_P) * mExcedente_P * mExcedente114_P) + mCouta_P - mSUBS_P
               mCON.Item("SUBN").Total = (mSALDO_P / mDiasMes_P) * mDiasPago_P

               ' CALCULAR EL CREDITO AL SALARIO DE LA TABLA MENSUAL (115)
               mCRED_P = mTABLA_115.CuotaFija
               mCON.Item("CRED").Total = (mCRED_P / mDiasMes_P) * mDiasPago_P
               ' CRED's Cap values override without any Capturado check.
               If mCON.Item("CRED").Cap1 <> 0.0 Then
                   mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
               ElseIf mCON.Item("CRED").Cap2 <> 0.0 Then
                   mCON.Item("CRED").Total = mCON.Item("CRED").Cap2
               ElseIf mCON.Item("CRED").Cap3 <> 0.0 Then
                   mCON.Item("CRED").Total = mCON.Item("CRED").Cap3
               End If

               'CALCULA NETO EN IMPUESTO 
               mISPT_NETO = mCON.Item("IMP1").Total - (mCON.Item("SUBS").Total + mCON.Item("CRED").Total)
               If mISPT_NETO > 0.0 Then
                   mCON.Item("51").Total = mISPT_NETO
                   mCON.Item("51A").Total = 0.0
               Else
                   mCON.Item("51").Total = 0.0
                   mCON.Item("51A").Total = mISPT_NETO
               End If

               ' A captured 51 takes its first nonzero Cap value but does not clear 51A here.
               If mCON.Item("51").Capturado Then
                   If mCON.Item("51").Cap1 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap1
                   ElseIf mCON.Item("51").Cap2 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap2
                   ElseIf mCON.Item("51").Cap3 <> 0.0 Then
                       mCON.Item("51").Total = mCON.Item("51").Cap3
                   End If
               End If

               ' 51A's Cap values apply without a Capturado check and without clearing 51, so both
               ' can end up nonzero.
               If mCON.Item("51A").Cap1 <> 0.0 Then
                   mCON.Item("51A").Total = mCON.Item("51A").Cap1
               ElseIf mCON.Item("51A").Cap2 <> 0.0 Then
                   mCON.Item("51A").Total = mCON.Item("51A").Cap2
               ElseIf mCON.Item("51A").Cap3 <> 0.0 Then
                   mCON.Item("51A").Total = mCON.Item("51A").Cap3
               End If

           Catch ex As Exception
               MessageBox.Show("d_51_ISPT_SA_ (" & mTRA.Clave.Trim & "): " & ex.Message)
           End Try

       End Function

       ''' <summary>
       ''' Computes 51B for concepts 30 and 21 when their Reglamento is 86, using the same
       ''' marginal-rate method as the 31/31A routine but spreading over 30 days instead of 30.4.
       ''' Concept 30 can instead take a captured value from 51B or 51D. In a period that is
       ''' IsEspecial but not IsEspecial2, it also clears 51, 51A, IMP1 and CRED.
       ''' </summary>
       Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

           Dim mCON As CLS_COLLECTION_CONCEPTOS

           Dim mBaseISPT As Double
           Dim mFNC_Exento_P As Double
           Dim mFNC_Gravado As Double
           Dim mISPT_Exento As Double
           Dim mISPT_Gravado_Y_Exento As Double
           Dim mBase_P As Double
           Dim mBase_Gravada_y_Exenta As Double
           Dim mTasa_P As Double
           Dim mISPT_P_Exento As Double
           Dim mProvision As Double
           Dim mTotal_P As Double

           Dim mTotal_F As Double

           Dim mIMPUESTOS_P As CLS_IMPUESTOS
           Dim mIMPUESTOS_F As CLS_IMPUESTOS
           Dim mIMPUESTOS_P_GRA As CLS_IMPUESTOS
           Dim mDias As Integer

           mIMPUESTOS_P = New CLS_IMPUESTOS
           mIMPUESTOS_P_GRA = New CLS_IMPUESTOS
           mIMPUESTOS_F = New CLS_IMPUESTOS

           Try

               mCON = mCONCEPTOS

               ' The same 30-day count sets both the salary base and the monthly share of each
               ' amount.
               mDias = 30
               mBaseISPT = mTRABAJADOR.SueldoDiario * mDias

               ' CALCULA BASE ISPT NORMAL
               mIMPUESTOS_P.CalculoReglamento113SinSubsEmp_(mBaseISPT)

               ' FINIQUITOS 
               If mCON.Item("30").Reglamento = 86 Then

                   If mCON.Item("51B").Capturado Then
                       mTotal_P = mCON.Item("51B").Cap1
                   ElseIf mCON.Item("51D").Capturado Then
                       ' Only a 51D whose Cap3 equals 1 supplies its Cap1. Otherwise, when 51D is
                       ' captured, the concept 30 portion stays at its default of 0 and nothing is
                       ' calculated.
                       If mCON.Item("51D").Cap3 = 1.0 Then
                           mTotal_P = mCON.Item("51D").Cap1
                       End If
                   Else
                       ' Amount net of EX30, spread as amount / 365 * 30; for example 7300 gives a
                       ' share of 600.
                       mFNC_Exento_P = mCON.Item("30").Total - mCON.Item("EX30").Total
                       mFNC_Gravado = mFNC_Exento_P / 365 * mDias
                       mBase_P = mBaseISPT + mFNC_Gravado
                       mIMPUESTOS_P_GRA.CalculoReglamento113SinSubsEmp_(mBase_P)
                       mISPT_Gravado_Y_Exento = mIMPUESTOS_P_GRA.ISPT - mIMPUESTOS_P.ISPT
                       If mFNC_Gravado <> 0 Then
                           mTasa_P = mISPT_Gravado_Y_Exento / mFNC_Gravado
                           mTotal_P = mFNC_Exento_P * mTasa_P
                       Else
                           mTotal_P = 0.0
                       End If
                   End If
               Else
                   mTotal_P = 0.0
               End If

               ' INDEMNIZACION 
               If mCON.Item("21").Reglamento = 86 Then

                   ' Same steps for concept 21 net of EX21, using its own CLS_IMPUESTOS object.
                   ' Example: 7300 gives a share of 600; a tax rise of 150 gives rate 0.25 and a
                   ' result of 1825.
                   mFNC_Exento_P = mCON.Item("21").Total - mCON.Item("EX21").Total
                   mFNC_Gravado = mFNC_Exento_P / 365 * mDias
                   mBase_P = mBaseISPT + mFNC_Gravado
                   mIMPUESTOS_F.CalculoReglamento113SinSubsEmp_(mBase_P)

                   mISPT_Gravado_Y_Exento = mIMPUESTOS_F.ISPT - mIMPUESTOS_P.ISPT
                   ' The share is zero only when the amount is zero, so the guard avoids dividing
                   ' by zero without changing the result.
                   If mFNC_Gravado <> 0 Then
                       mTasa_P = mISPT_Gravado_Y_Exento / mFNC_Gravado
                       mTotal_F = mFNC_Exento_P * mTasa_P
                   Else
                       mTotal_F = 0.0
                   End If

               Else

                   mTotal_F = 0.0

               End If

               ' 51B is overwritten, not added to, with the sum of both portions.
               mCON.Item("51B").Total = mTotal_P + mTotal_F

               ' For such special periods the regular tax results are wiped, so this must run
               ' after the 51 routines for the wipe to stick.
               If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                   mCON.Item("51A").Total = 0.0
                   mCON.Item("51").Total = 0.0
                   mCON.Item("IMP1").Total = 0.0
                   mCON.Item("CRED").Total = 0.0
               End If

           Catch ex As Exception
               MessageBox.Show("CLS_ZENRANOR.d__REGLAMENTO_86_ : " & ex.Message)
           End Try

       End Function

   End Class
