' Computes payroll deduction amounts, each function writing the Total of one entry in the concepts
' collection, which is indexed by concept code such as "58" or "66". Most follow one pattern: an
' entry marked Capturado takes its captured value (Cap1, sometimes Cap2 or Cap3), and otherwise a
' rule applies that depends on the worker's company key, category factor, branch and worker type
' and on the period flags. Some rules read totals other concepts must already hold (DNOM, DVAC,
' DPEND, 40, 41, 56) and amounts accumulated so far in the month or bimester from the second
' collection, so those must be computed first. Fixed amounts, the daily UMA and the minimum wage
' come from the shared gPARAMS02 parameters. Results live only in the collection, and any
' exception is shown in a message box and swallowed, leaving the Total as it stood.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO

#Region "CLS_CRYSTAL_CUN_034 0001- 0099"

#End Region

#Region "CLS_CRYSTAL_CUN_034 0100- 0199"
    ''' <summary>
    ''' Union dues (58). A captured amount wins. Otherwise a flat CuotaSindicalMonto goes either to
    ''' category S workers at companies outside 001–006 and 012 (only while that amount is nonzero)
    ''' or to any company 005 worker whose branch is not 005, whatever their category. Remaining
    ''' category S workers get a company-specific rule. No branch zeroes Total first, so a worker
    ''' matching no rule keeps whatever Total the entry already had.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mNOMINA = mCONCEPTOS
            Dim mPER = mPERIODO
            Dim mTRAB = mTRABAJADOR
            Dim mMANUAL = mANUALES

            ' Daily base chosen by the concept's AplicaUma flag: the UMA when it is "SI", the
            ' minimum wage otherwise. Only the company 012 rule below reads it.
            Dim xUMA As Double = IIf(mNOMINA("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mNOMINA("58").Capturado Then
                mNOMINA("58").Total = mNOMINA("58").Cap1
            ElseIf ((mTRAB.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRAB.ClaveCompania.Trim <> "001" And mTRAB.ClaveCompania.Trim <> "002" And mTRAB.ClaveCompania.Trim <> "003" And mTRAB.ClaveCompania.Trim <> "004" And mTRAB.ClaveCompania.Trim <> "005" And mTRAB.ClaveCompania.Trim <> "006" And mTRAB.ClaveCompania.Trim <> "012")) Or (mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim <> "005")) Then
                ' The condition above mixes non-short-circuit And/Or. Its second group (company
                ' 005, branch other than 005) does not test CategoriaFactor.
                mNOMINA("58").Total = gPARAMS02.CuotaSindicalMonto
            ElseIf mTRAB.CategoriaFactor.Trim = "S" Then
                ' Company 001 charges 3% of the daily salary per payroll day, skipping worker
                ' types that start with "SM" (those go to concept 77). Example: salary 500 and
                ' DNOM 15 give 500 × 0.03 × 15 = 225.
                If mTRAB.ClaveCompania.Trim = "001" And Mid(mTRAB.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                    mNOMINA("58").Total = mTRAB.SueldoDiario * 0.03 * mNOMINA("DNOM").Total
                End If
                ' Company 002 uses the same days-based formula at 2% and the same "SM" exclusion.
                If mTRAB.ClaveCompania.Trim = "002" And Mid(mTRAB.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                    mNOMINA("58").Total = mTRAB.SueldoDiario * 0.02 * mNOMINA("DNOM").Total
                End If
                ' Company 003 counts vacation and pending days as well as payroll days, with no
                ' worker-type exclusion. Example: salary 400 with DNOM 12, DVAC 2 and DPEND 1
                ' gives 400 × 0.03 × 15 = 180.
                If mTRAB.ClaveCompania.Trim = "003" Then
                    mNOMINA("58").Total = mTRAB.SueldoDiario * 0.03 * (mNOMINA("DNOM").Total + mNOMINA("DVAC").Total + mNOMINA("DPEND").Total)
                End If
                ' Company 004 charges the flat amount in the period that starts a month. The type
                ' test is an exact "SMA" match, not the "SM" prefix test used above.
                If mTRAB.ClaveCompania.Trim = "004" And mTRAB.TipoTrabajador.Trim <> "SMA" And mPER.IsMesInicio Then
                    mNOMINA("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                ' Also charges at month end when nothing has yet accumulated for 58 this month, so
                ' a month with no charge in its start period still receives one.
                If mTRAB.ClaveCompania.Trim = "004" And mTRAB.TipoTrabajador.Trim <> "SMA" And mMANUAL("58").AcumuladoMensual = 0 And mPER.IsMesFin Then
                    mNOMINA("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                ' Company 005 branch 005 is charged only at month end. Its other branches were
                ' already handled by the flat-amount path above.
                If mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim = "005" And mPER.IsMesFin Then
                    mNOMINA("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                If mTRAB.ClaveCompania.Trim = "006" Then
                    mNOMINA("58").Total = mTRAB.SueldoDiario * 0.02 * mNOMINA("DNOM").Total
                End If
                ' Company 012 charges half the daily base. Example: a base of 100 gives 50.
                If mTRAB.ClaveCompania.Trim = "012" Then
                    mNOMINA("58").Total = xUMA / 2
                End If
            End If
        Catch ex As Exception
            ' The catch reports the error and returns normally, so the rest of the payroll run
            ' carries on with this concept possibly unset.
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance (58A) for category S workers of companies 009 and 012. It charges 34.5 per
    ''' period, and at month end it charges whatever is still missing to reach 69 for the month.
    ''' Example: 34.5 already accumulated at month end gives 34.5; nothing accumulated gives 69.
    ''' </summary>
    Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mNOMINA = mCONCEPTOS
            Dim mMANUAL = mANUALES
            Dim mPER = mPERIODO
            Dim mTRAB = mTRABAJADOR
            ' Workers outside the two companies or of another category are left untouched,
            ' including any captured value.
            If (mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012") AndAlso mTRAB.CategoriaFactor.Trim = "S" Then
                If mNOMINA("58A").Capturado Then
                    mNOMINA("58A").Total = mNOMINA("58A").Cap1
                Else
                    ' At month end with 69 or more already accumulated, the condition fails and
                    ' the Else still charges 34.5.
                    If mPER.IsMesFin And mMANUAL("58A").AcumuladoMensual < 69 Then
                        mNOMINA("58A").Total = 69 - mMANUAL("58A").AcumuladoMensual
                    Else
                        mNOMINA("58A").Total = 34.5
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as 58A with a monthly target of 5 and 2.5 per period. Example: 2.5 accumulated
    ''' at month end gives 2.5; 1 accumulated gives 4.
    ''' </summary>
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mNOMINA = mCONCEPTOS
            Dim mMANUAL = mANUALES
            Dim mPER = mPERIODO
            Dim mTRAB = mTRABAJADOR
            If (mTRAB.ClaveCompania.Trim = "009" Or mTRAB.ClaveCompania.Trim = "012") AndAlso mTRAB.CategoriaFactor.Trim = "S" Then
                If mNOMINA("58B").Capturado Then
                    mNOMINA("58B").Total = mNOMINA("58B").Cap1
                Else
                    ' The And here does not short-circuit, so the accumulation lookup runs even
                    ' outside month end.
                    If mPER.IsMesFin And mMANUAL("58B").AcumuladoMensual < 5 Then
                        mNOMINA("58B").Total = 5 - mMANUAL("58B").AcumuladoMensual
                    Else
                        mNOMINA("58B").Total = 2.5
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Employee dining (59) starts from zero. A captured entry uses Cap1 as an amount if it is
    ''' nonzero, otherwise Cap2 as a count priced at gPARAMS02.Alimentos, otherwise zero. Example:
    ''' Cap2 = 10 with Alimentos = 30 gives 300.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mNOMINA = mCONCEPTOS
            Dim xUMA As Double = IIf(mNOMINA("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mNOMINA("59").Total = 0
            If mNOMINA("59").Capturado Then
                If mNOMINA("59").Cap1 <> 0 Then
                    mNOMINA("59").Total = mNOMINA("59").Cap1
                ElseIf mNOMINA("59").Cap2 <> 0 Then
                    mNOMINA("59").Total = mNOMINA("59").Cap2 * gPARAMS02.Alimentos
                Else
                    mNOMINA("59").Total = 0
                End If
            Else
                ' Uncaptured category C workers are charged the sum of concepts 40 and 41, so
                ' those totals must already be calculated for the period. Other categories stay at
                ' zero.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mNOMINA("59").Total = mNOMINA("40").Total + mNOMINA("41").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union life insurance (60A) is reset to zero, then either takes the captured Cap1 or, for
    ''' category S workers at company 005 branch 005, the SeguroVidaSindicato parameter.
    ''' </summary>
    Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mNOMINA = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            mNOMINA("60A").Total = 0
            If mNOMINA("60A").Capturado Then
                mNOMINA("60A").Total = mNOMINA("60A").Cap1
            ElseIf mTRAB.CategoriaFactor.Trim = "S" AndAlso mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim = "005" Then
                mNOMINA("60A").Total = gPARAMS02.SeguroVidaSindicato
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Salary advance (61) is always recomputed, with no Capturado check: Cap1 days of daily salary
    ''' plus the fixed amount in Cap2. Example: salary 600, Cap1 = 2, Cap2 = 100 gives 1300.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB = mTRABAJADOR
            Dim mNOMINA = mCONCEPTOS
            mNOMINA("61").Total = mTRAB.SueldoDiario * mNOMINA("61").Cap1 + mNOMINA("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund loan (63) only copies a captured Cap1. An uncaptured entry keeps its existing
    ''' Total.
    ''' </summary>
    Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("63").Capturado Then
                mNOMINA("63").Total = mNOMINA("63").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other deductions (65), captured-only like 63.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("65").Capturado Then
                mNOMINA("65").Total = mNOMINA("65").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Funeral expenses (65A): a captured Cap1, or else a flat 5 for category S workers of company
    ''' 001. The balances collection is accepted but not read here.
    ''' </summary>
    Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mNOMINA = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            If mNOMINA("65A").Capturado Then
                mNOMINA("65A").Total = mNOMINA("65A").Cap1
            ElseIf (mTRAB.CategoriaFactor.Trim = "S" And mTRAB.ClaveCompania.Trim = "001") And mTRAB.TipoTrabajador.Trim <> "SMA" Then
                mNOMINA("65A").Total = 5
            End If
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Petty-cash advance (65B), captured-only.
    ''' </summary>
    Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("65B").Capturado Then
                mNOMINA("65B").Total = mNOMINA("65B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Call charges (65C), captured-only.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("65C").Capturado Then
                mNOMINA("65C").Total = mNOMINA("65C").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Card replacement (65F), captured-only.
    ''' </summary>
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("65F").Capturado Then
                mNOMINA("65F").Total = mNOMINA("65F").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing insurance (66) applies only while concept 56 has a nonzero total for the period, so
    ''' 56 must be computed first. Otherwise 66 is forced to zero, even if captured.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER = mPERIODO
            Dim mNOMINA = mCONCEPTOS
            Dim mMANUAL = mANUALES

            If mNOMINA("56").Total <> 0 Then
                ' A captured entry takes the first nonzero of Cap1, Cap2 and Cap3. When all three
                ' are zero, the fallback writes Cap1, which is zero.
                If mNOMINA("66").Capturado Then
                    If mNOMINA("66").Cap1 <> 0 Then
                        mNOMINA("66").Total = mNOMINA("66").Cap1
                    ElseIf mNOMINA("66").Cap2 <> 0 Then
                        mNOMINA("66").Total = mNOMINA("66").Cap2
                    ElseIf mNOMINA("66").Cap3 <> 0 Then
                        mNOMINA("66").Total = mNOMINA("66").Cap3
                    Else
                        mNOMINA("66").Total = mNOMINA("66").Cap1
                    End If
                Else
                    ' An uncaptured entry spreads the PolizaSeguroInfonavit premium across the
                    ' bimester's periods and charges the remainder at bimester end. Once the
                    ' accumulated amount reaches the premium, it charges nothing.
                    If mMANUAL("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If mPER.IsBimestreFin Then
                            ' Example: with a premium of 30 and 22.5 already accumulated, the
                            ' bimester's last period charges 7.5.
                            mNOMINA("66").Total = gPARAMS02.PolizaSeguroInfonavit - mMANUAL("66").AcumuladoBimestral
                        Else
                            ' Example: a premium of 30 over 4 periods charges 7.5 per period
                            ' before the bimester ends.
                            mNOMINA("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPER.PeriodosBimestre
                        End If
                    Else
                        mNOMINA("66").Total = 0
                    End If
                End If
            Else
                mNOMINA("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing (67), captured-only. An uncaptured entry keeps its Total.
    ''' </summary>
    Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("67").Capturado Then
                mNOMINA("67").Total = mNOMINA("67").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liabilities (68), captured-only.
    ''' </summary>
    Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("68").Capturado Then
                mNOMINA("68").Total = mNOMINA("68").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Dentist discount (68A), captured-only.
    ''' </summary>
    Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("68A").Capturado Then
                mNOMINA("68A").Total = mNOMINA("68A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Store discount (69), captured-only.
    ''' </summary>
    Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("69").Capturado Then
                mNOMINA("69").Total = mNOMINA("69").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Car insurance (70), captured-only.
    ''' </summary>
    Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("70").Capturado Then
                mNOMINA("70").Total = mNOMINA("70").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "CLS_CRYSTAL_CUN_034 0300- 0399"

    ''' <summary>
    ''' Footwear discount (71D), captured-only.
    ''' </summary>
    Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("71D").Capturado Then
                mNOMINA("71D").Total = mNOMINA("71D").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Officials and employees (72), captured-only.
    ''' </summary>
    Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("72").Capturado Then
                mNOMINA("72").Total = mNOMINA("72").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Equipment replacement fee (73), captured-only.
    ''' </summary>
    Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("73").Capturado Then
                mNOMINA("73").Total = mNOMINA("73").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uniforms (74), captured-only.
    ''' </summary>
    Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("74").Capturado Then
                mNOMINA("74").Total = mNOMINA("74").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dining discount (75), captured-only. It is separate from the computed dining concept 59.
    ''' </summary>
    Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("75").Capturado Then
                mNOMINA("75").Total = mNOMINA("75").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Musicians' union dues (77) cover the worker types that 58 excludes at companies 001 and 002
    ''' by their "SM" prefix. A captured Cap1 wins.
    ''' </summary>
    Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            Dim mTRAB = mTRABAJADOR
            If mNOMINA("77").Capturado Then
                mNOMINA("77").Total = mNOMINA("77").Cap1
            Else
                ' Mid takes the first two characters of the trimmed type, or the whole string if
                ' it is shorter.
                If Mid(mTRAB.TipoTrabajador.Trim, 1, 2) = "SM" Then
                    If mTRAB.ClaveCompania.Trim = "001" Or mTRAB.ClaveCompania.Trim = "002" Then
                        ' Companies 001 and 002 charge 5% of the daily salary per payroll day.
                        ' Example: salary 500 and DNOM 15 give 500 × 0.05 × 15 = 375.
                        mNOMINA("77").Total = mTRAB.SueldoDiario * 0.05 * mNOMINA("DNOM").Total
                    End If
                    If mTRAB.ClaveCompania.Trim = "004" Then
                        ' Company 004 charges a fixed 284 each time the function runs. An SM
                        ' worker at any other company keeps its existing Total.
                        mNOMINA("77").Total = 284
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Parking (78), captured-only. An uncaptured entry keeps its Total.
    ''' </summary>
    Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mNOMINA = mCONCEPTOS
            If mNOMINA("78").Capturado Then
                mNOMINA("78").Total = mNOMINA("78").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "CLS_CRYSTAL_CUN_034 0400- 0499"

#End Region

#Region "CLS_CRYSTAL_CUN_034 0500- 0599"
#End Region

#Region "CLS_CRYSTAL_CUN_034 0600- 0699"

#End Region

#Region "CLS_CRYSTAL_CUN_034 0700- 0799"

#End Region

#Region "CLS_CRYSTAL_CUN_034 0800- 0899"

#End Region

End Class
