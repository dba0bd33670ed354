' Computes individual payroll concepts for one worker and period by reading and rewriting the
' shared concept collection in place. Most methods take a captured amount (Capturado, Cap1 to
' Cap3) or derive one from day-count concepts, global parameters in gPARAMS02, balances or
' accumulated figures, then set Total and split it into Exento and Gravado. Several methods add
' their Total to the PGR1 accumulator, which d_51_ISPT_SegunTabla later reads as its taxable base,
' so those methods must run before it and only once per run. p_44Z_LIQFAEMPTRAB_ consumes and
' zeroes concepts 44, 44A and 28, so it must run after them. Errors are caught per method and
' shown with MessageBox, which is why Windows Forms is imported, and the calculation then
' continues with whatever was already written.
Imports System.Windows.Forms

Partial Public Class CLS_BELRETRO : Implements I_FORMULARIO

    ''' <summary>
    ''' Produces concept 42 either from a captured amount or from worked days × daily wage × a
    ''' factor, capped by a per-day ceiling built from UI_Diario. Its amount is registered as fully
    ''' exempt in EX42 and added to the EXEN accumulator. MOD_CALCULO "F" excludes DVAC days and,
    ''' when the concept's IsFiniquito is 0, clears it. A TipoNomina of F reverses the whole result
    ''' at the end.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim FondoAhorroQuincenal As Double
        Dim TotalFondoAhorro As Double

        Dim mDVAC As Double

        Dim TotalTrabajados As Double

        Dim mFACTOR As Double
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim mTD As Double = 0
        Dim aux_falta As Double = 0
        Dim vDias As Double
        Try

            Dim mESPERIODO As CLS_PERIODO
            Dim mESTRABAJADOR As CLS_TRABAJADORc

            mESPERIODO = mPERIODO
            mESTRABAJADOR = mTRABAJADOR

            cCONCEPTOS = mCONCEPTOS

            'Se toma el valor desde Parametros ****************
            Dim UI_Diario As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' In mode "F", vacation days (DVAC) are left out of both the ceiling below and the
            ' worked-day count in the non-captured branch.
            mDVAC = cCONCEPTOS.Item("DVAC").Total
            If MOD_CALCULO = "F" Then
                mDVAC = 0
            End If

            ' Ceiling: UI_Diario × 30 × 10 × 0.13 is a monthly figure, divided by 30 to give a
            ' daily amount and multiplied by the counted days. Example: UI_Diario 100 gives 3900,
            ' then 130 per day; with DNOM 15 and the other three at 0, the ceiling is 1950.
            FondoAhorroQuincenal = UI_Diario * 30 * 10 * 0.13
            FondoAhorroQuincenal = (FondoAhorroQuincenal / 30) * (cCONCEPTOS.Item("DNOM").Total + mDVAC + cCONCEPTOS.Item("SEPD").Total + cCONCEPTOS.Item("DPEND").Total)
            vDias = mESPERIODO.Dias

            '******************************************************************************************************************

            If mCONCEPTOS.Item("42").Capturado Then
                ' A captured concept uses Cap1 as the amount. A Cap1 of zero yields 0, and Cap2
                ' and Cap3 are ignored here.
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    TotalFondoAhorro = mCONCEPTOS.Item("42").Total
                Else
                    TotalFondoAhorro = 0
                    mCONCEPTOS.Item("42").Total = TotalFondoAhorro
                End If
                ' In mode "F", unless the concept is marked IsFiniquito, the capture is wiped and
                ' Capturado is reset so that the stored values do not carry into later runs.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    TotalFondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = TotalFondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = TotalFondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = TotalFondoAhorro
                    mCONCEPTOS.Item("42").Total = TotalFondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' Provisional split only. The common tail after the If block recomputes Exento and
                ' Gravado for both branches.
                cCONCEPTOS.Item("42").Exento = TotalFondoAhorro
                cCONCEPTOS.Item("42").Gravado = cCONCEPTOS.Item("42").Total - cCONCEPTOS.Item("42").Exento
            Else
                ' Lists are matched with commas on both sides, so the parameter must look like
                ' ",10,20,". Department "10" finds ",10," and returns early, but "1" does not
                ' match. A nonzero InStr counts as True. Exiting here skips the tail too, so
                ' concept 42, EX42 and EXEN are left untouched.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mESTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mESTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                TotalTrabajados = cCONCEPTOS.Item("DVIG").Total + mDVAC + cCONCEPTOS.Item("SEPD").Total + cCONCEPTOS.Item("DPEND").Total
                ' Days that count besides DVIG: vacation (zero in mode "F"), DIASC, DPEND and
                ' SEPD. This sum replaces the first TotalTrabajados formula.
                mTD = mDVAC + cCONCEPTOS.Item("DIASC").Total + cCONCEPTOS.Item("DPEND").Total + cCONCEPTOS.Item("SEPD").Total
                ' Absences are reduced by DIASO before being subtracted. Example: DVIG 15, mTD 0,
                ' DAUS 2, DIASO 0 gives 13 days. A negative result is clamped to 0.
                aux_falta = cCONCEPTOS.Item("DAUS").Total - cCONCEPTOS.Item("DIASO").Total
                TotalTrabajados = cCONCEPTOS.Item("DVIG").Total + mTD - aux_falta
                If TotalTrabajados <= 0 Then TotalTrabajados = 0
                '*************************************************************************************************

                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ' Only the first character of TipoTrabajador is tested. Any value starting
                    ' with "S" uses FondoAhorroSp, and every other value, including empty, uses
                    ' FondoAhorroCp.
                    mFACTOR = gPARAMS02.FondoAhorroSp
                Else
                    mFACTOR = gPARAMS02.FondoAhorroCp
                End If

                ' Example: SueldoDiario 500 × 13 days × factor 0.13 = 845. Cap1 receives the day
                ' count, not money, so a later captured run would treat that number as the amount.
                TotalFondoAhorro = mESTRABAJADOR.SueldoDiario * TotalTrabajados * mFACTOR
                cCONCEPTOS.Item("42").Cap1 = TotalTrabajados
                cCONCEPTOS.Item("42").Total = TotalFondoAhorro

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                    TotalFondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = TotalFondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = TotalFondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = TotalFondoAhorro
                    mCONCEPTOS.Item("42").Total = TotalFondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                If TotalFondoAhorro > FondoAhorroQuincenal Then TotalFondoAhorro = FondoAhorroQuincenal

            End If
            ' Common to both branches. The amount is mirrored into EX42 and added to EXEN, so
            ' Exento equals Total and Gravado always ends at 0 for concept 42.
            cCONCEPTOS.Item("42").Total = TotalFondoAhorro
            cCONCEPTOS.Item("EX42").Total = TotalFondoAhorro
            cCONCEPTOS.Item("EXEN").Total += cCONCEPTOS.Item("EX42").Total
            cCONCEPTOS.Item("42").Exento = TotalFondoAhorro
            cCONCEPTOS.Item("42").Gravado = cCONCEPTOS.Item("42").Total - cCONCEPTOS.Item("42").Exento


            ' For this payroll type the concept is undone. EXEN is reduced by EX42 before EX42 is
            ' zeroed, which keeps the accumulator consistent with what was added just above.
            If mESPERIODO.TipoNomina = eTipoNomina.F Then
                cCONCEPTOS.Item("EXEN").Total -= cCONCEPTOS.Item("EX42").Total
                cCONCEPTOS.Item("42").Total = 0
                cCONCEPTOS.Item("EX42").Total = 0
                cCONCEPTOS.Item("42").Exento = 0
                cCONCEPTOS.Item("42").Gravado = 0
            End If


        Catch ex As Exception
            ' Items already written before the failure keep their new values, and execution of the
            ' payroll continues.
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 42A only takes captured amounts, using the first nonzero of Cap1, Cap2 and Cap3, or
    ''' 0 when all three are zero. When it is not captured, Total keeps its existing value. Exento
    ''' and Gravado are always zeroed.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim cCONCEPTO As CLS_CONCEPTO

            cCONCEPTO = mCONCEPTOS.Item("42A")

            If cCONCEPTO.Capturado Then
                If cCONCEPTO.Cap1 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2
                ElseIf cCONCEPTO.Cap3 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                Else
                    cCONCEPTO.Total = 0
                End If
            End If

            cCONCEPTO.Exento = 0
            cCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured concept 43 takes Cap1; otherwise Total stays as already set. Whatever Total holds
    ''' is added to PGR1 and is fully taxable. Each call adds again, so it must run once per
    ''' calculation.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mESCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mESCONCEPTOS = mCONCEPTOS

            If mESCONCEPTOS.Item("43").Capturado Then mESCONCEPTOS.Item("43").Total = mESCONCEPTOS.Item("43").Cap1

            mESCONCEPTOS.Item("PGR1").Total += mESCONCEPTOS.Item("43").Total

            mESCONCEPTOS.Item("43").Exento = 0
            mESCONCEPTOS.Item("43").Gravado = mESCONCEPTOS.Item("43").Total - mESCONCEPTOS.Item("43").Exento

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 uses the first nonzero capture, or 0. Without a capture it takes the balance
    ''' stored under key "54" in mSALDOS. When that balance is absent, Total is left unchanged.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            Dim mESCONCEPTO As CLS_CONCEPTO

            mESCONCEPTO = mCONCEPTOS.Item("44")

            If mESCONCEPTO.Capturado = True Then
                If mESCONCEPTO.Cap1 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap1
                ElseIf mESCONCEPTO.Cap2 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap2
                ElseIf mESCONCEPTO.Cap3 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap3
                Else
                    mESCONCEPTO.Total = 0
                End If
            Else
                ' Guards against a missing balance entry; the Saldo is read only when the lookup
                ' returns an object.
                If mSALDOS.Item("54") IsNot Nothing Then
                    mESCONCEPTO.Total = mSALDOS.Item("54").Saldo
                End If
            End If

            mESCONCEPTO.Exento = 0
            mESCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Same pattern as p_44 for concept 44A, fed from the balance under "54A" when nothing is
    ''' captured. Its result is later consumed by p_44Z_LIQFAEMPTRAB_.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            Dim mESCONCEPTO As CLS_CONCEPTO

            mESCONCEPTO = mCONCEPTOS.Item("44A")

            If mESCONCEPTO.Capturado = True Then
                If mESCONCEPTO.Cap1 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap1
                ElseIf mESCONCEPTO.Cap2 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap2
                ElseIf mESCONCEPTO.Cap3 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap3
                Else
                    mESCONCEPTO.Total = 0
                End If
            Else
                If mSALDOS.Item("54A") IsNot Nothing Then
                    mESCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                End If
            End If

            mESCONCEPTO.Exento = 0
            mESCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Writes to concept "43", the same item that p_43_ValesGasolina_ fills, so whichever runs last
    ''' decides its Total. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            Dim mESCONCEPTO As CLS_CONCEPTO

            mESCONCEPTO = mCONCEPTOS.Item("43")

            If mESCONCEPTO.Capturado = True Then
                If mESCONCEPTO.Cap1 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap1
                ElseIf mESCONCEPTO.Cap2 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap2
                ElseIf mESCONCEPTO.Cap3 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap3
                Else
                    mESCONCEPTO.Total = 0
                End If
            Else
                ' Uncaptured amount is the annual accumulation of concept 54 minus half of concept
                ' 71's Total. Example: 10000 − 2000 / 2 = 9000.
                mESCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Same rules as the trabajador variant, writing concept 43A. Both read 54 and 71, so without
    ''' captures they produce identical totals.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            Dim mESCONCEPTO As CLS_CONCEPTO

            mESCONCEPTO = mCONCEPTOS.Item("43A")

            If mESCONCEPTO.Capturado = True Then
                If mESCONCEPTO.Cap1 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap1
                ElseIf mESCONCEPTO.Cap2 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap2
                ElseIf mESCONCEPTO.Cap3 <> 0 Then
                    mESCONCEPTO.Total = mESCONCEPTO.Cap3
                Else
                    mESCONCEPTO.Total = 0
                End If
            Else
                mESCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Gathers concepts 44, 44A and 28 into 44Z. It must run after those are computed, because it
    ''' zeroes them afterwards.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim mESCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            mESCONCEPTOS = mCONCEPTOS

            ' A captured concept takes the first nonzero Cap. When all three are zero, Total is
            ' left as it was rather than set to 0.
            If mESCONCEPTOS.Item("44Z").Capturado = True Then
                If mESCONCEPTOS.Item("44Z").Cap1 <> 0 Then
                    mESCONCEPTOS.Item("44Z").Total = mESCONCEPTOS.Item("44Z").Cap1
                ElseIf mESCONCEPTOS.Item("44Z").Cap2 <> 0 Then
                    mESCONCEPTOS.Item("44Z").Total = mESCONCEPTOS.Item("44Z").Cap2
                ElseIf mESCONCEPTOS.Item("44Z").Cap3 <> 0 Then
                    mESCONCEPTOS.Item("44Z").Total = mESCONCEPTOS.Item("44Z").Cap3
                End If
            Else
                ' Example: 44 = 3000, 44A = 3000, 28 = 500 gives 44Z = 6500.
                mESCONCEPTOS.Item("44Z").Total = mESCONCEPTOS.Item("44").Total + mESCONCEPTOS.Item("44A").Total + mESCONCEPTOS.Item("28").Total
            End If

            ' The source concepts are zeroed in both branches, so a captured 44Z still discards
            ' them and their amounts are not paid twice.
            mESCONCEPTOS.Item("44").Total = 0
            mESCONCEPTOS.Item("44A").Total = 0
            mESCONCEPTOS.Item("28").Total = 0

            mESCONCEPTOS.Item("44Z").Exento = 0
            mESCONCEPTOS.Item("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes concept 45 from a captured amount or a per-day rate × worked days. The exempt
    ''' portion, limited to UI_Diario × worked days, is recorded on concept 49, and concept 45 keeps
    ''' the remainder as Gravado.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vNumDias As Double

        Dim ValesDespensa As Double
        Dim ValesDespensa100 As Double
        Dim ValesDespensaMensual As Double
        Dim TVales As Double

        '*****************************************************************************************************

        Dim TotalTrabajados As Double

        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim cCONCEPTOSA As CLS_COLLECTION_CONCEPTOS

        Dim mESPERIODO As CLS_PERIODO
        Dim mESTRABAJADOR As CLS_TRABAJADORc


        Try


            mESPERIODO = mPERIODO
            mESTRABAJADOR = mTRABAJADOR

            cCONCEPTOS = mCONCEPTOS
            cCONCEPTOSA = mANUALES

            ' Worked days here subtract all of DAUS with no DIASO offset, unlike p_42 and p_45A.
            TotalTrabajados = cCONCEPTOS.Item("DVIG").Total + cCONCEPTOS.Item("DVAC").Total + cCONCEPTOS.Item("SEPD").Total + cCONCEPTOS.Item("DPEND").Total
            TotalTrabajados = TotalTrabajados - cCONCEPTOS.Item("DAUS").Total


            Dim mDVIGA As Double
            Dim mDVACA As Double
            Dim mSEPTDA As Double
            Dim mDPENDA As Double
            Dim TotalTrabajadosA As Double

            mDVIGA = cCONCEPTOSA.Item("DVIG").AcumuladoMensual
            mDVACA = cCONCEPTOSA.Item("DVAC").AcumuladoMensual
            mSEPTDA = cCONCEPTOSA.Item("SEPD").AcumuladoMensual
            mDPENDA = cCONCEPTOSA.Item("DPEND").AcumuladoMensual
            TotalTrabajadosA = mDVIGA + mDVACA + mSEPTDA + mDPENDA
            TotalTrabajadosA = TotalTrabajadosA - cCONCEPTOSA.Item("DAUS").AcumuladoMensual


            vNumDias = DateTime.DaysInMonth(Year(mESPERIODO.FechaInicial), Month(mESPERIODO.FechaInicial))

            ' Here the daily unit is chosen by the boolean Exento_UMA, whereas p_42 and p_45A
            ' compare AplicaUma to the string "SI".
            Dim UI_Diario As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            ' Exemption limit: UI_Diario × worked days. With 15 days and UI_Diario 100 the limit
            ' is 1500. Negative days give a negative limit, and it is not clamped here.
            ValesDespensaMensual = UI_Diario * TotalTrabajados

            ValesDespensa = 0

            ' A captured concept uses Cap1, and a zero Cap1 gives 0.
            If cCONCEPTOS.Item("45").Capturado Then

                If cCONCEPTOS.Item("45").Cap1 <> 0 Then
                    ValesDespensa = cCONCEPTOS.Item("45").Cap1
                Else
                    ValesDespensa = 0
                End If
            Else
                ' The per-day rate depends on CategoriaFactor being exactly "S" (ValesDespensaSc);
                ' any other value uses ValesDespensaCc. Example: 120 × 15 = 1800.
                ValesDespensa = IIf(mTRABAJADOR.CategoriaFactor = "S", gPARAMS02.ValesDespensaSc, gPARAMS02.ValesDespensaCc) * TotalTrabajados

            End If

            'PANTALLA
            ValesDespensa += cCONCEPTOS.Item("02G").Total * ValesDespensa100
            ValesDespensa += cCONCEPTOS.Item("02T").Total * ValesDespensa100

            cCONCEPTOS.Item("45").Total = ValesDespensa

            ' The exempt part is the smaller of Total and the limit. Example: min(1800, 1500) =
            ' 1500.
            TVales = IIf((cCONCEPTOS.Item("45").Total <= ValesDespensaMensual), cCONCEPTOS.Item("45").Total, ValesDespensaMensual)

            ' Concept 49 holds the exempt part as both Total and Exento. Concept 45's own Exento
            ' is not set, and its Gravado is derived from 49. Example: 1800 − 1500 = 300.
            cCONCEPTOS.Item("49").Total = TVales
            cCONCEPTOS.Item("49").Exento = TVales

            cCONCEPTOS.Item("45").Gravado = (cCONCEPTOS.Item("45").Total - cCONCEPTOS.Item("49").Exento)

            '****************************************************************************************

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mESTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 45A is paid only from a capture, capped at UI_Diario × worked days, then added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim mESCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mESTRABAJADOR As CLS_TRABAJADORc
            Dim mESCONCEPTOSA As CLS_COLLECTION_CONCEPTOS
            Dim mESPERIODO As CLS_PERIODO
            Dim vNumDias As Double
            Dim ValesDespensaMaximo As Double

            mESCONCEPTOS = mCONCEPTOS
            mESTRABAJADOR = mTRABAJADOR
            mESCONCEPTOSA = mANUALES
            mESPERIODO = mPERIODO

            ' Reset first so that a non-captured run ends at 0 instead of reusing a previous
            ' Total.
            mESCONCEPTOS.Item("45A").Total = 0

            mESTRABAJADOR.LoadKardexBasico()

            vNumDias = DateTime.DaysInMonth(Year(mESPERIODO.FechaInicial), Month(mESPERIODO.FechaInicial))


            Dim TotalTrabajados As Double

            TotalTrabajados = mESCONCEPTOS.Item("DVIG").Total + mESCONCEPTOS.Item("DVAC").Total + mESCONCEPTOS.Item("SEPD").Total + mESCONCEPTOS.Item("DPEND").Total
            ' Absences are netted with DIASO before being subtracted. Example: 15 + 0 + 0 + 0 − (3
            ' − 1) = 13 days.
            TotalTrabajados = TotalTrabajados - (mESCONCEPTOS.Item("DAUS").Total - mESCONCEPTOS.Item("DIASO").Total)

            Dim mDVIGA As Double
            Dim mDVACA As Double
            Dim mSEPTDA As Double
            Dim mDPENDA As Double
            Dim TotalTrabajadosA As Double

            mDVIGA = mESCONCEPTOSA.Item("DVIG").AcumuladoMensual
            mDVACA = mESCONCEPTOSA.Item("DVAC").AcumuladoMensual
            mSEPTDA = mESCONCEPTOSA.Item("SEPD").AcumuladoMensual
            mDPENDA = mESCONCEPTOSA.Item("DPEND").AcumuladoMensual
            TotalTrabajadosA = mDVIGA + mDVACA + mSEPTDA + mDPENDA
            TotalTrabajadosA = TotalTrabajadosA - (mESCONCEPTOSA.Item("DAUS").AcumuladoMensual + mESCONCEPTOSA.Item("DIASO").AcumuladoMensual)


            Dim UI_Diario As Double = IIf(mESCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' With UI_Diario 100 and 10 days the maximum is 1000. A negative day count is clamped
            ' to a maximum of 0.
            ValesDespensaMaximo = UI_Diario * TotalTrabajados

            If ValesDespensaMaximo < 0 Then ValesDespensaMaximo = 0

            ' The capture is applied before the cap. Example: Cap1 1200 against a maximum of 1000
            ' becomes 1000.
            If mESCONCEPTOS.Item("45A").Capturado Then mESCONCEPTOS.Item("45A").Total = mESCONCEPTOS.Item("45A").Cap1
            If mESCONCEPTOS.Item("45A").Total > ValesDespensaMaximo Then mESCONCEPTOS.Item("45A").Total = ValesDespensaMaximo

            ' The capped value goes into PGR1, and Gravado equals Total because Exento is 0.
            mESCONCEPTOS.Item("PGR1").Total += mESCONCEPTOS.Item("45A").Total

            mESCONCEPTOS.Item("45A").Exento = 0
            mESCONCEPTOS.Item("45A").Gravado = mESCONCEPTOS.Item("45A").Total - mESCONCEPTOS.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 46 is computed only when Subsidio_Incap is nonzero; otherwise nothing is written.
    ''' Cap1 is days paid at 40% of the daily wage, Cap2 is days at the full daily wage, and Cap3 is
    ''' a direct amount. Example: SueldoDiario 500, Cap1 3 gives 600. With all three at zero, Total
    ''' stays unchanged. It is not added to PGR1 here.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mESCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim mESTRABAJADOR As CLS_TRABAJADORc

            mESCONCEPTOS = mCONCEPTOS
            mESTRABAJADOR = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then
                If mESCONCEPTOS.Item("46").Cap1 <> 0 Then
                    mESCONCEPTOS.Item("46").Total = mESTRABAJADOR.SueldoDiario * 0.4 * mESCONCEPTOS.Item("46").Cap1
                ElseIf mESCONCEPTOS.Item("46").Cap2 <> 0 Then
                    mESCONCEPTOS.Item("46").Total = mESTRABAJADOR.SueldoDiario * mESCONCEPTOS.Item("46").Cap2
                ElseIf mESCONCEPTOS.Item("46").Cap3 <> 0 Then
                    mESCONCEPTOS.Item("46").Total = mESCONCEPTOS.Item("46").Cap3
                End If

                ' A mode of 1 makes it fully taxable, and 2 makes it fully exempt. Any other
                ' nonzero mode computes Total but leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    mESCONCEPTOS.Item("46").Exento = 0
                    mESCONCEPTOS.Item("46").Gravado = mESCONCEPTOS.Item("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    mESCONCEPTOS.Item("46").Exento = mESCONCEPTOS.Item("46").Total
                    mESCONCEPTOS.Item("46").Gravado = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 50 takes the first nonzero Cap regardless of Capturado. When all are zero, the
    ''' existing Total is kept. It is then added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mESCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            mESCONCEPTOS = mCONCEPTOS

            If mESCONCEPTOS.Item("50").Cap1 <> 0 Then
                mESCONCEPTOS.Item("50").Total = mESCONCEPTOS.Item("50").Cap1
            ElseIf mESCONCEPTOS.Item("50").Cap2 <> 0 Then
                mESCONCEPTOS.Item("50").Total = mESCONCEPTOS.Item("50").Cap2
            ElseIf mESCONCEPTOS.Item("50").Cap3 <> 0 Then
                mESCONCEPTOS.Item("50").Total = mESCONCEPTOS.Item("50").Cap3
            End If

            mESCONCEPTOS.Item("PGR1").Total += mESCONCEPTOS.Item("50").Total

            mESCONCEPTOS.Item("50").Exento = 0
            mESCONCEPTOS.Item("50").Gravado = mESCONCEPTOS.Item("50").Total - mESCONCEPTOS.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture priority as concept 50 without checking Capturado. The result is added to PGR1
    ''' and Gravado equals Total.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            Dim mESCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            mESCONCEPTOS = mCONCEPTOS

            If mESCONCEPTOS.Item("56B").Cap1 <> 0 Then
                mESCONCEPTOS.Item("56B").Total = mESCONCEPTOS.Item("56B").Cap1
            ElseIf mESCONCEPTOS.Item("56B").Cap2 <> 0 Then
                mESCONCEPTOS.Item("56B").Total = mESCONCEPTOS.Item("56B").Cap2
            ElseIf mESCONCEPTOS.Item("56B").Cap3 <> 0 Then
                mESCONCEPTOS.Item("56B").Total = mESCONCEPTOS.Item("56B").Cap3
            End If

            mESCONCEPTOS.Item("PGR1").Total += mESCONCEPTOS.Item("56B").Total

            mESCONCEPTOS.Item("56B").Exento = 0
            mESCONCEPTOS.Item("56B").Gravado = mESCONCEPTOS.Item("56B").Total - mESCONCEPTOS.Item("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Computes concept 51B from concepts 08A, 31 and 31A when their Reglamento is 86. For each
    ''' one, the amount is spread to a monthly share (amount / 365 × 30.4), and the extra tax caused
    ''' by adding that share to the monthly salary is found. The resulting effective rate is applied
    ''' to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vNumDias As Double
        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Dim cIMPUESTO_NORMAL As New CLS_IMPUESTOS
        Dim cIMPUESTO_TEMP As New CLS_IMPUESTOS


        Dim cIMPUESTO_NORMAL_MAS_FONACOT As New CLS_IMPUESTOS

        Dim SUELDO_MENSUAL As Double

        Dim AguinaldoISSSTE As Double

        Dim mb_60_PTU As Double

        Dim mPD_86_MF As Double
        Dim mPD_86_PTU As Double

        Try

            cCONCEPTOS = mCONCEPTOS

            vNumDias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The monthly salary always uses 30 days, and the base tax on it is computed once and
            ' reused for all three concepts.
            SUELDO_MENSUAL = mTRABAJADOR.SueldoDiario * 30

            mPD_86_MF = 0
            mPD_86_PTU = 0

            'INICIAMOS AQUI PRIMER SI HAY MONTOS EN LA PERCEPCION DE REGLAMENTO 86

            cIMPUESTO_NORMAL.CalculoReglamento113SinSubsEmp_(SUELDO_MENSUAL)

            Dim ptuTotal_86 As Double = 0
            Dim Base_accion_ptu As Double = 0
            Dim isr_Total_ptu As Double = 0

            ' A captured 51B takes Cap1 as is and skips the calculation.
            If cCONCEPTOS.Item("51B").Capturado Then
                'MOTIVO AQUI SE RECUPERA LO CAPTURADO ES PARA AJUSTE DEL INTEGRADOR
                cCONCEPTOS.Item("51B").Total = cCONCEPTOS.Item("51B").Cap1

            Else

                If (cCONCEPTOS.Item("08A").Reglamento = 86) Then
                    AguinaldoISSSTE = cCONCEPTOS.Item("08A").Total

                    'BASE1 OPCIONAL DESDE EL REGLAMENTO 86 DE PTU
                    ptuTotal_86 = (AguinaldoISSSTE / 365) * 30.4

                    'BASE2 OPCIONAL DESDE EL REGLAMENTO 86 DE PTU
                    Base_accion_ptu = SUELDO_MENSUAL + ptuTotal_86

                    ' cIMPUESTO_TEMP is reused for each concept. Each call recomputes ISPT for the
                    ' new base before it is read.
                    cIMPUESTO_TEMP.CalculoReglamento113SinSubsEmp_(Base_accion_ptu)

                    ' Marginal tax on the share. Example: amount 36500 gives a share of 3040. If
                    ' ISPT is 1600 on salary + share and 1000 on salary alone, the difference is
                    ' 600.
                    isr_Total_ptu = cIMPUESTO_TEMP.ISPT - cIMPUESTO_NORMAL.ISPT

                    If ptuTotal_86 <> 0 Then
                        ' The rate is 600 / 3040 ≈ 0.1974, applied to the full 36500, which gives
                        ' about 7204. The zero check avoids a NaN or infinite rate when the amount
                        ' is 0.
                        mb_60_PTU = isr_Total_ptu / ptuTotal_86
                        mPD_86_PTU = AguinaldoISSSTE * mb_60_PTU
                    Else
                        mPD_86_PTU = 0
                    End If

                Else
                    mPD_86_PTU = 0
                End If


                If (cCONCEPTOS.Item("31").Reglamento = 86) Then
                    ' Only the non-exempt part of concept 31 (Total minus EX31) is used.
                    AguinaldoISSSTE = cCONCEPTOS.Item("31").Total - cCONCEPTOS.Item("EX31").Total

                    'BASE1 OPCIONAL DESDE EL REGLAMENTO 86 DE PTU
                    ptuTotal_86 = (AguinaldoISSSTE / 365) * 30.4

                    'BASE2 OPCIONAL DESDE EL REGLAMENTO 86 DE PTU
                    Base_accion_ptu = SUELDO_MENSUAL + ptuTotal_86

                    cIMPUESTO_TEMP.CalculoReglamento113SinSubsEmp_(Base_accion_ptu)

                    isr_Total_ptu = cIMPUESTO_TEMP.ISPT - cIMPUESTO_NORMAL.ISPT


                    If ptuTotal_86 <> 0 Then
                        mb_60_PTU = isr_Total_ptu / ptuTotal_86
                        mPD_86_MF += AguinaldoISSSTE * mb_60_PTU
                    Else
                        mPD_86_MF += 0
                    End If
                Else
                    mPD_86_MF += 0
                End If

                If (cCONCEPTOS.Item("31A").Reglamento = 86) Then
                    AguinaldoISSSTE = cCONCEPTOS.Item("31A").Total

                    'BASE1 OPCIONAL DESDE EL REGLAMENTO 86 DE PTU
                    ptuTotal_86 = (AguinaldoISSSTE / 365) * 30.4
                    'BASE2 OPCIONAL DESDE EL REGLAMENTO 86 DE PTU
                    Base_accion_ptu = SUELDO_MENSUAL + ptuTotal_86

                    cIMPUESTO_TEMP.CalculoReglamento113SinSubsEmp_(Base_accion_ptu)

                    isr_Total_ptu = cIMPUESTO_TEMP.ISPT - cIMPUESTO_NORMAL.ISPT

                    If ptuTotal_86 <> 0 Then
                        mb_60_PTU = isr_Total_ptu / ptuTotal_86
                        mPD_86_MF += AguinaldoISSSTE * mb_60_PTU
                    Else
                        mPD_86_MF += 0
                    End If
                Else
                    mPD_86_MF += 0
                End If
                ' The 08A result and the accumulated 31 and 31A results are summed. A negative sum
                ' is clamped to 0.
                cCONCEPTOS.Item("51B").Total = mPD_86_MF + mPD_86_PTU
                If cCONCEPTOS.Item("51B").Total < 0 Then
                    cCONCEPTOS.Item("51B").Total = 0
                End If
            End If

            'OBS MUY IMPORTANTE OJO ESTE CONCEPTO DEBE IR AQUI PEGADO SIEMPRE EN ESTA FORMULA
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes PGR1 as the taxable base and computes tax (IMP1) and subsidy (CRED) with the period's
    ''' table. The net goes to 51 when positive or to 51A as a negative amount when negative.
    ''' Captures on 51 or 51A then override the computed values.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mESTRABAJADOR As CLS_TRABAJADORc

        Try
            Dim mESCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim mESPERIODO As CLS_PERIODO


            mESTRABAJADOR = mTRABAJADOR
            mESPERIODO = mPERIODO
            mESCONCEPTOS = mCONCEPTOS

            Dim TotalGravado As Double

            Dim ISR As Double
            Dim subsidio As Double

            TotalGravado = mESCONCEPTOS.Item("PGR1").Total

            ISR = 0
            subsidio = 0

            ' A zero or negative base leaves both ISR and subsidy at 0.
            If TotalGravado > 0 Then
                ISR = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mESPERIODO.Tabla_Ispt.Trim, TotalGravado)
                subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mESPERIODO.Tabla_Ispt.Trim, TotalGravado)
            End If

            mESCONCEPTOS.Item("IMP1").Total = ISR
            mESCONCEPTOS.Item("CRED").Total = subsidio

            Dim ISR_GRAVADO As Double


            ' Example: ISR 800 and subsidy 200 give 51 = 600 and 51A = 0. ISR 100 and subsidy 250
            ' give 51A = −150 and 51 = 0. A net of exactly 0 matches neither branch, so both keep
            ' their previous totals.
            ISR_GRAVADO = mESCONCEPTOS.Item("IMP1").Total - mESCONCEPTOS.Item("CRED").Total

            If ISR_GRAVADO > 0 Then
                mESCONCEPTOS.Item("51").Total = ISR_GRAVADO
                mESCONCEPTOS.Item("51A").Total = 0

            ElseIf ISR_GRAVADO < 0 Then
                mESCONCEPTOS.Item("51").Total = 0
                mESCONCEPTOS.Item("51A").Total = ISR_GRAVADO
            End If


            ' A capture on 51 zeroes 51A. The 51A check below runs afterwards, so if both are
            ' captured, 51A wins and 51 ends at 0. A capture whose three Caps are zero still
            ' clears the other concept.
            If mESCONCEPTOS.Item("51").Capturado Then
                mESCONCEPTOS.Item("51A").Total = 0

                If mESCONCEPTOS.Item("51").Cap1 <> 0 Then
                    mESCONCEPTOS.Item("51").Total = mESCONCEPTOS.Item("51").Cap1
                ElseIf mESCONCEPTOS.Item("51").Cap2 <> 0 Then
                    mESCONCEPTOS.Item("51").Total = mESCONCEPTOS.Item("51").Cap2
                ElseIf mESCONCEPTOS.Item("51").Cap3 <> 0 Then
                    mESCONCEPTOS.Item("51").Total = mESCONCEPTOS.Item("51").Cap3
                End If

            End If

            If mESCONCEPTOS.Item("51A").Capturado Then
                mESCONCEPTOS.Item("51").Total = 0

                If mESCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    mESCONCEPTOS.Item("51A").Total = mESCONCEPTOS.Item("51A").Cap1
                ElseIf mESCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    mESCONCEPTOS.Item("51A").Total = mESCONCEPTOS.Item("51A").Cap2
                ElseIf mESCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    mESCONCEPTOS.Item("51A").Total = mESCONCEPTOS.Item("51A").Cap3
                End If

            End If


        Catch ex As Exception
            ' mESTRABAJADOR is declared outside the Try so the worker's key can be shown in this
            ' message.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mESTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


End Class
