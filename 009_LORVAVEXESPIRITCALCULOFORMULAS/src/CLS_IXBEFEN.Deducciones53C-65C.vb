' Computes payroll concept amounts and writes each result into the Total of an entry in the passed
' CLS_COLLECTION_CONCEPTOS, looked up by its code. Most methods follow one pattern: when the
' entry's Capturado flag is set, they take a Cap value; otherwise they derive the amount from the
' worker, the period, global parameters and tables, or the Totals of other concepts. Because
' several methods read Totals that other concepts produce (45B, 42, 39, 59A, PERC, 51, 52, NOGR
' and the day counts), those concepts must be calculated first. No method assigns a return value.
' Any exception is shown in a message box and swallowed, so the entry keeps whatever Total it held
' at that moment.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

#Region "FALTAS"

    ''' <summary>
    ''' Captured entries take Cap1. Otherwise the worker's contract and Infonavit data are loaded
    ''' first, because CategoriaFactor, ClavePuesto and TipoContratacion are read right after. Only
    ''' workers whose CategoriaFactor starts with "S" and whose trimmed ClavePuesto is none of the
    ''' four listed codes are charged. In every other case the non-captured path does not reset
    ''' Total, so the entry keeps its earlier value.
    ''' </summary>
    Function d_53C_CUOTASINDPRODEFUNCION(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            ' Fixed amount, charged either whole or prorated by days.
            Dim mIMPORTE As Integer = 25

            If mCON("53C").Capturado Then
                mCON("53C").Total = mCON("53C").Cap1
            Else
                mTRA.GetTrabajadorDatosContrato()
                mTRA.GetTrabajadorDatosInfonavit()
                If Mid(mTRA.CategoriaFactor, 1, 1) = "S" AndAlso (mTRA.ClavePuesto.Trim <> "0700" And mTRA.ClavePuesto.Trim <> "0700A" And mTRA.ClavePuesto.Trim <> "0700B" And mTRA.ClavePuesto.Trim <> "0700C") Then
                    ' EVENTUAL contracts pay every period in proportion to the days in
                    ' DVIG+SEPD+DFXV. Other contracts pay the whole amount, but only in a period
                    ' where IsMesFin is true. Example: with 15 days, 25 / 30.4166 * 15 ≈ 12.33.
                    If mTRA.TipoContratacion.Trim = "EVENTUAL" Then
                        mCON("53C").Total = mIMPORTE / 30.4166 * (mCON("DVIG").Total + mCON("SEPD").Total + mCON("DFXV").Total)
                    ElseIf mPER.IsMesFin Then
                        mCON("53C").Total = mIMPORTE
                    End If
                End If

                mCON("53C").Total = mCON("53C").Total

            End If

        Catch ex As Exception
            ' The error is only displayed, and the payroll run carries on with the current Total.
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is written to both 53D and 45B so the two stay equal. Otherwise 53D
    ''' copies the Total of 45B, which must already be computed.
    ''' </summary>
    Function d_53D_ValesEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("53D").Capturado Then
                mCON("53D").Total = mCON("53D").Cap1
                mCON("45B").Total = mCON("53D").Cap1
            Else
                mCON("53D").Total = mCON("45B").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_ValesEspecial : " & ex.Message)
        End Try

    End Function

#End Region

#Region "FONDO_AHORRO"

    ''' <summary>
    ''' When captured with a nonzero Cap1, both 54 and 54A take Cap1. When captured with Cap1 = 0,
    ''' both are left untouched. When not captured, both mirror the Total of 42, so 42 has to run
    ''' first.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("54").Capturado Then
                If mCON("54").Cap1 <> 0 Then
                    mCON("54").Total = mCON("54").Cap1
                    mCON("54A").Total = mCON("54").Cap1
                End If
            Else
                mCON("54").Total = mCON("42").Total
                mCON("54A").Total = mCON("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PENSION_ALIMENTICIA"

    ''' <summary>
    ''' When not captured, LoadKardexBasico runs before the call, and the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia. That call receives the company and worker keys, the
    ''' payroll type as a string, the period key, the current Totals of PERC, 51, 51A, 52 and NOGR,
    ''' and six zero arguments. All of those concepts must be computed before this one.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            If mCON("55").Capturado Then
                mCON("55").Total = mCON("55").Cap1
            Else
                mTRA.LoadKardexBasico()
                mCON("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRA.ClaveCompania, mTRA.Clave, CStr(mPER.TipoNomina), mPER.Clave, mCON("PERC").Total, mCON("51").Total, mCON("51A").Total, mCON("52").Total, 0, 0, 0, 0, 0, 0, mCON("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry is set, to Cap1. Otherwise Total is left as it was.
    ''' </summary>
    Function d_55A_PENSION_ALIMENTICIA2(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("55A").Capturado Then
                mCON("55A").Total = mCON("55A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try
    End Function

#End Region

#Region "INFONAVIT"

    ''' <summary>
    ''' Sets the Total of concept 56 in one of three ways. A captured entry takes its first nonzero
    ''' Cap value. A worker with Tipo_mov_infonavit = 1 gets 0. Otherwise the amount follows
    ''' TipoCredito 1 to 4. For any other TipoCredito value, the Total is left unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mPER As CLS_PERIODO
        Dim mTRA As CLS_TRABAJADORc
        Dim mSalarioMinimo, mDias, mDiasMes, mDiasPeriodo, mSalario, mVecesSalario As Double
        Dim mDt As DataRow()
        Dim mPorcentaje As Double = 0

        Try
            mPER = mPERIODO
            mTRA = mTRABAJADOR
            mDiasMes = Date.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)
            ' Sum of seven day concepts, read only in the proportional branch below.
            mDiasPeriodo = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DIASX").Total
            mCONCEPTO = mCONCEPTOS("56")

            Dim mFaltas As Integer
            Dim strSQL As String
            Dim mDtFaltas As DataRow()
            Dim mFactor As Object

            ' The Cap fields are checked in order 1, 2, 3, and the first nonzero one wins.
            ' Example: Cap1 = 0 and Cap2 = 150 gives 150. All zeros give 0.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                    If mTRABAJADOR.InfonavitProporcional Then
                        mDias = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total

                        ' The worker key has single quotes doubled so it stays a valid
                        ' DataTable.Select literal. Dates are compared as dd/MM/yyyy text.
                        strSQL = "(cve146='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mTRA.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        mDtFaltas = gdtFALTAS.Select(strSQL)
                        mFaltas = mDtFaltas.Length

                        strSQL = "(CLAVE_TRABAJADOR='" & mTRA.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mTRA.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPER.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        mDtFaltas = gdtINCAPACIDADES.Select(strSQL)
                        mFaltas = mFaltas + mDtFaltas.Length

                        If mDias <= 0 Then
                            mDias = 0
                        End If
                        If mDias <> mDiasPeriodo Then
                            mDias = mDiasPeriodo
                        End If
                    Else
                        mDias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASX").Total + mCONCEPTOS("DPEND").Total
                        mDias -= mCONCEPTOS("DAUS").Total
                    End If

                    ' Day count used by every credit type below: DNOM+SEPD+DVAC+DIASC+DIASX+DPEND
                    ' minus DAUS. Example: 15 nomina days and 2 DAUS give 13.
                    mDias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DIASX").Total + mCONCEPTOS("DPEND").Total
                    mDias -= mCONCEPTOS("DAUS").Total
                    mDiasMes = mTRABAJADOR.DiasTopeInfonavit

                    ' Types 1 and 4 charge a percentage of SueldoIntegrado per day. For credits
                    ' granted on or before the fixed cutoff date, the percentage comes from the
                    ' gdtDESCUENTOsINFONAVIT table. For later credits, ValorCredito is used
                    ' directly as the percentage.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRA.FechaOtorgamiento <= CDate("30/1/1998") Then
                            ' The divisor is the daily UMA when AplicaUma is "SI" and
                            ' SalarioMinimoDf otherwise. Example: SueldoIntegrado 500 over a base
                            ' of 100 gives a ratio of 5.
                            mSalario = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mVecesSalario = mTRA.SueldoIntegrado / mSalario
                            ' Picks the row whose range satisfies Rango_inferior < ratio <=
                            ' Rango_superior. If no row matches, mPorcentaje stays 0 and the Total
                            ' becomes 0.
                            mDt = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mVecesSalario & " AND Rango_superior >= " & mVecesSalario)
                            If mDt.Length > 0 Then
                                ' ValorCredito 20, 25 or 30 selects the column of the same name
                                ' with a % suffix. Any other value is itself used as the
                                ' percentage.
                                If mTRA.ValorCredito = 20 Then
                                    mPorcentaje = CDbl(mDt(0)("20%"))
                                ElseIf mTRA.ValorCredito = 25 Then
                                    mPorcentaje = CDbl(mDt(0)("25%"))
                                ElseIf mTRA.ValorCredito = 30 Then
                                    mPorcentaje = CDbl(mDt(0)("30%"))
                                Else
                                    mPorcentaje = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            mPorcentaje = mTRABAJADOR.ValorCredito
                        End If
                        ' Cap3 keeps the day count that was used, for the entry's record.
                        mCONCEPTO.Cap3 = mDias
                        ' Example: 20 percent, SueldoIntegrado 500 and 13 days give 20 * 500 * 13
                        ' / 100 = 1300.
                        mCONCEPTO.Total = mPorcentaje * (mTRABAJADOR.SueldoIntegrado * mDias) / 100
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        ' Type 2 charges ValorCredito as a flat amount, with no day proration, and
                        ' Cap3 is not written.
                        mCONCEPTO.Total = mTRABAJADOR.ValorCredito
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        ' Type 3 scales ValorCredito by a base amount, times 2, prorated over the
                        ' bimester days. FactorSubcidio is the base when it is positive. Example:
                        ' factor 100, ValorCredito 10, Dias_Bim 61 and 15 days give 100 * 10 * 2 /
                        ' 61 * 15 ≈ 491.80.
                        If gPARAMS02.FactorSubcidio > 0 Then
                            mFactor = gPARAMS02.FactorSubcidio
                            mCONCEPTO.Cap3 = mDias
                            mCONCEPTO.Total = mFactor * mTRABAJADOR.ValorCredito * 2 / mPER.Dias_Bim * mDias
                        Else
                            ' Without a positive FactorSubcidio, the base becomes the daily UMA or
                            ' SalarioMinimoDf, chosen by AplicaUma as above.
                            mSalarioMinimo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mCONCEPTO.Cap3 = mDias
                            ' Category C divides by a flat 60 instead of Dias_Bim. Example: base
                            ' 100, ValorCredito 10 and 15 days give 100 * 10 * 2 / 60 * 15 = 500.
                            If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "C" Then
                                mCONCEPTO.Total = mSalarioMinimo * mTRABAJADOR.ValorCredito * 2 / 60 * mDias
                            Else
                                mCONCEPTO.Total = mSalarioMinimo * mTRABAJADOR.ValorCredito * 2 / mPER.Dias_Bim * mDias
                            End If
                        End If
                    End If
                End If
            Else
                ' Reached only when Tipo_mov_infonavit is 1.
                mCONCEPTO.Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ :  " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does not look at Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes the Total. If
    ''' all three are zero, the Total is left as it was.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("56A").Cap1 <> 0 Then
                mCON("56A").Total = mCON("56A").Cap1
            ElseIf mCON("56A").Cap2 <> 0 Then
                mCON("56A").Total = mCON("56A").Cap2
            ElseIf mCON("56A").Cap3 <> 0 Then
                mCON("56A").Total = mCON("56A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule over Cap1 to Cap3 as 56A, also without checking Capturado. All zeros
    ''' leave the Total unchanged.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("56C").Cap1 <> 0 Then
                mCON("56C").Total = mCON("56C").Cap1
            ElseIf mCON("56C").Cap2 <> 0 Then
                mCON("56C").Total = mCON("56C").Cap2
            ElseIf mCON("56C").Cap3 <> 0 Then
                mCON("56C").Total = mCON("56C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FONACOT"

    ''' <summary>
    ''' Only a captured entry is set, to Cap1. Otherwise the Total is left untouched.
    ''' </summary>
    Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("57A").Capturado Then
                mCON("57A").Total = mCON("57A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Cuotas Sindicales"

    ''' <summary>
    ''' Total is reset to 0 first, so a worker who meets no condition ends with 0 rather than a
    ''' leftover value.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDiasDescuento As Double

            mCON("58").Total = 0
            If mCON("58").Capturado Then
                mCON("58").Total = mCON("58").Cap1

            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mCON("PERC").Total > 0 Then
                If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                    ' Charged days are DVIG+SEPD+DVAC+DPEND minus DAUS, with a floor of 0.
                    mDiasDescuento = mCON("DVIG").Total + mCON("SEPD").Total + mCON("DVAC").Total + mCON("DPEND").Total
                    mDiasDescuento -= mCON("DAUS").Total
                    mDiasDescuento = IIf(mDiasDescuento < 0, 0, mDiasDescuento)
                    ' Example: SueldoDiario 300, CuotaSindPuesto 0.01 and 15 − 1 = 14 days give
                    ' 300 * 0.01 * 14 = 42.
                    mCON("58").Total = (mTRA.SueldoDiario * mTRABAJADOR.CuotaSindPuesto) * mDiasDescuento
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured entries take Cap1, or 0 when Cap1 is zero. Otherwise the InscripcionSindical
    ''' parameter is charged only to category "S" workers with no accumulated annual PERC. The
    ''' annual value is read from mANUALES, not from the period concepts. Other workers keep
    ''' whatever Total the entry already had.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("58A").Capturado Then
                If mCON("58A").Cap1 <> 0 Then
                    mCON("58A").Total = mCON("58A").Cap1
                Else
                    mCON("58A").Total = 0
                End If
            Else
                If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    mCON("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reset to 0, then only a captured entry takes Cap1, so the non-captured path always yields 0.
    ''' </summary>
    Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCON("58B").Total = 0
            If mCON("58B").Capturado Then
                If mCON("58B").Cap1 <> 0 Then
                    mCON("58B").Total = mCON("58B").Cap1
                Else
                    mCON("58B").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Comedor"


    ''' <summary>
    ''' Total is reset to 0 before any branch. The base amount is chosen up front: the daily UMA
    ''' when AplicaUma is "SI", SalarioMinimoDf otherwise.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDt As DataRow()
            Dim strSQL As String
            Dim mObservaciones As String = ""
            Dim mSalario As Double = IIf(mCON("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mCON("59").Total = 0

            If mCON("59").Capturado Then
                '-----------------------------------------------------------------------------
                'capturado
                '-----------------------------------------------------------------------------
                If mCON("59").Cap1 <> 0 Then
                    mCON("59").Total = mCON("59").Cap1
                Else
                    mCON("59").Total = 0
                End If
            Else
                ' The automatic charge applies only when 39 and 59A together total 0, so both must
                ' be computed before this method.
                If mCON("39").Total + mCON("59A").Total = 0 Then

                    'busca en movimientos extras si tiene apartado el trabajador en uso_comedor
                    strSQL = "CLAVE_TRABAJADOR = '" & mTRA.Clave.Trim.Replace("'", "''") & "'"
                    mDt = gdtDATOsEXTRAS.Select(strSQL)
                    ' Only the first matching row of gdtDATOsEXTRAS is read. A DBNull uso_comedor,
                    ' or no row at all, leaves an empty string.
                    If mDt.Length > 0 Then
                        mObservaciones = IIf(Not IsDBNull(mDt(0)("uso_comedor")), mDt(0)("uso_comedor"), "")
                    End If

                    ' Charges only when the DescuentoComedor parameter is on and uso_comedor does
                    ' not start with "N", after trimming and uppercasing. An empty value therefore
                    ' still allows the charge.
                    If gPARAMS02.DescuentoComedor And Mid(mObservaciones.Trim.ToUpper, 1, 1) <> "N" Then

                        If Mid(mTRA.CategoriaFactor, 1, 1) = "C" Then
                            ' The charge is a fraction of the daily UMA or minimum wage: 0.05
                            ' for category C and 0.01 for all others.
                            mCON("59").Total = mSalario * 0.05
                        Else
                            mCON("59").Total = mSalario * 0.01

                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Reset to 0, then set to Cap1 when captured or to the Total of 39 otherwise. Since 59 reads
    ''' this Total, 59A has to run before 59.
    ''' </summary>
    Function d_59A_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCON("59A").Total = 0


            If mCON("59A").Capturado Then
                '-----------------------------------------------------------------------------
                'capturado
                '-----------------------------------------------------------------------------
                mCON("59A").Total = mCON("59A").Cap1
            Else
                mCON("59A").Total = mCON("39").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_59A_COMEDOREMPLEADOS_() : " & ex.Message)

        End Try

    End Function

#End Region

#Region "Segurovida"

    ''' <summary>
    ''' The Total ends as Cap1 when captured and 0 in every other case, because of the reset that
    ''' comes first.
    ''' </summary>
    Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCON("60A").Total = 0

            If mCON("60A").Capturado Then
                '-----------------------------------------------------------------------------
                'capturado
                '-----------------------------------------------------------------------------
                If mCON("60A").Cap1 <> 0 Then
                    mCON("60A").Total = mCON("60A").Cap1
                Else
                    mCON("60A").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)

        End Try

    End Function

#End Region

#Region "ANTICIPO_SUELDO"

    ''' <summary>
    ''' Always computed, with no Capturado check: Cap1 days of SueldoDiario plus the fixed Cap2.
    ''' Example: 400 * 2 + 150 = 950.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCON("61").Total = (mTRA.SueldoDiario * mCON("61").Cap1) + mCON("61").Cap2

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)

        End Try

    End Function

#End Region


#Region "OTRAS_DEDUCCIONES"

    ''' <summary>
    ''' Ignores Capturado and uses the first nonzero of Cap1, Cap2 and Cap3. If all three are zero,
    ''' the Total is left unchanged.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCON("65").Cap1 <> 0 Then
                mCON("65").Total = mCON("65").Cap1
            ElseIf mCON("65").Cap2 <> 0 Then
                mCON("65").Total = mCON("65").Cap2
            ElseIf mCON("65").Cap3 <> 0 Then
                mCON("65").Total = mCON("65").Cap3

            End If

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Captured entries take Cap1, or 0 when Cap1 is zero. Otherwise the Total is not touched.
    ''' </summary>
    Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

            If mCON("65A").Capturado Then
                If mCON("65A").Cap1 <> 0 Then
                    mCON("65A").Total = mCON("65A").Cap1
                Else
                    mCON("65A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Always computed: Cap1 days of SueldoDiario plus Cap2. Example: 300 * 3 + 50 = 950.
    ''' </summary>
    Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCON("65B").Total = (mCON("65B").Cap1 * mTRABAJADOR.SueldoDiario) + mCON("65B").Cap2

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Copies Cap1 on every call, whatever the Capturado flag.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mCON("65C").Total = mCON("65C").Cap1

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)

        End Try

    End Function

#End Region

#End Region

End Class
