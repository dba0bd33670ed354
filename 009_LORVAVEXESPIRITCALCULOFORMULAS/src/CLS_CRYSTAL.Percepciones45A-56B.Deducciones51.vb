' Computes several payroll perceptions and the income-tax deduction for one worker and period by
' reading and writing the Total, Exento and Gravado fields of items in a concept collection keyed
' by strings. Each perception method (45A, 46, 50, 56B) sets its item's Total, adds it into the
' "PGR1" item and marks the whole amount as taxable, so these must run before any tax method that
' reads PGR1. d_51x_REGLAMENTO_86_PTU_ puts an average-rate tax for items 08A, 31 and 31A into
' 51B. The three d_51 variants turn PGR1 into IMP1 and CRED and put a positive net in 51 or a
' negative one in 51A, with captured values taking precedence. Each method catches its own errors
' and shows them in a message box, so items written before the failure stay changed.
Option Strict Off
Option Explicit On

Imports LorvavexModTrab
Imports CapaNegocio
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO

#Region "Calculo Complemento de Sueldo"
    ''' <summary>
    ''' Prorates the captured monthly amount in Cap1 by the days to pay. The divisor is 30 for
    ''' CategoriaFactor "C" and the real length of the month otherwise; for example, Cap1 3000 over
    ''' 14 days gives 3000/30*14 = 1400 for "C", or 3000/28*14 = 1500 in a 28-day month. When
    ''' nothing is captured, only company "006" with category "C" gets an amount.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPERIODOx As CLS_PERIODO = mPERIODO

            ' Resets the total first, so a captured worker whose company, branch and category
            ' match no block below contributes 0, not a stale value.
            mCONCEPTOSx.Item("45A").Total = 0

            mTRABAJADORx.LoadKardexBasico()

            ' Length of the month the period starts in, for example 31 for a period starting in
            ' January; used as the divisor for every non-"C" category.
            Dim Dias_mes_Complement = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODOx.FechaInicial), DateAndTime.Month(mPERIODOx.FechaInicial))

            Dim dias_reales_para_pago As Double
            Dim mDiasReales_Para_Nomina As Double

            ' Days to pay = DVIG + DVAC + SEPD + DPEND - DAUS + DIASO; for example 15 + 0 + 0 + 0
            ' - 2 + 1 = 14.
            dias_reales_para_pago = mCONCEPTOSx.Item("DVIG").Total + _
                                    mCONCEPTOSx.Item("DVAC").Total + _
                                        mCONCEPTOSx.Item("SEPD").Total + _
                                            mCONCEPTOSx.Item("DPEND").Total
            dias_reales_para_pago = dias_reales_para_pago - mCONCEPTOSx.Item("DAUS").Total
            dias_reales_para_pago = dias_reales_para_pago + mCONCEPTOSx.Item("DIASO").Total

            mDiasReales_Para_Nomina = mANUALESx.Item("DVIG").AcumuladoMensual + _
                                        mANUALESx.Item("DVAC").AcumuladoMensual + _
                                            mANUALESx.Item("SEPD").AcumuladoMensual + _
                                                 mANUALESx.Item("DPEND").AcumuladoMensual
            mDiasReales_Para_Nomina = mDiasReales_Para_Nomina - mANUALESx.Item("DAUS").AcumuladoMensual
            mDiasReales_Para_Nomina = mDiasReales_Para_Nomina + mANUALESx.Item("DIASO").AcumuladoMensual

            Dim salario_minimo As Double = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADORx, mPERIODOx)) * dias_reales_para_pago
            salario_minimo = System.Math.Round(salario_minimo, 0)

            ' The blocks are separate Ifs, not ElseIf, but their company and branch tests exclude
            ' each other, so at most one applies. In company "006" only category "S" gets a
            ' prorated amount; any other category there keeps 0.
            If mCONCEPTOSx.Item("45A").Capturado Then
                If mTRABAJADORx.ClaveCompania.Trim = "001" Or mTRABAJADORx.ClaveCompania.Trim = "004" Then
                    If mTRABAJADORx.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOSx.Item("45A").Total = (mCONCEPTOSx.Item("45A").Cap1 / 30) * dias_reales_para_pago
                    Else
                        mCONCEPTOSx.Item("45A").Total = (mCONCEPTOSx.Item("45A").Cap1 / Dias_mes_Complement) * dias_reales_para_pago
                    End If
                End If
                If mTRABAJADORx.ClaveCompania.Trim = "005" And mTRABAJADORx.ClaveSucursal.Trim = "005" Then  ' SC
                    If mTRABAJADORx.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOSx.Item("45A").Total = (mCONCEPTOSx.Item("45A").Cap1 / 30) * dias_reales_para_pago
                    Else
                        mCONCEPTOSx.Item("45A").Total = (mCONCEPTOSx.Item("45A").Cap1 / Dias_mes_Complement) * dias_reales_para_pago
                    End If
                End If
                If mTRABAJADORx.ClaveCompania.Trim = "005" And mTRABAJADORx.ClaveSucursal.Trim = "012" Then
                    If mTRABAJADORx.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOSx.Item("45A").Total = (mCONCEPTOSx.Item("45A").Cap1 / 30) * dias_reales_para_pago
                    Else
                        mCONCEPTOSx.Item("45A").Total = (mCONCEPTOSx.Item("45A").Cap1 / Dias_mes_Complement) * dias_reales_para_pago
                    End If
                End If
                If mTRABAJADORx.ClaveCompania.Trim = "002" Or mTRABAJADORx.ClaveCompania.Trim = "003" Then
                    If mTRABAJADORx.CategoriaFactor.Trim = "C" Then
                        mCONCEPTOSx.Item("45A").Total = (mCONCEPTOSx.Item("45A").Cap1 / 30) * dias_reales_para_pago
                    Else
                        mCONCEPTOSx.Item("45A").Total = (mCONCEPTOSx.Item("45A").Cap1 / Dias_mes_Complement) * dias_reales_para_pago
                    End If
                End If
                If mTRABAJADORx.ClaveCompania.Trim = "006" Then  '//CLINICA DE OJOS
                    If mTRABAJADORx.CategoriaFactor.Trim = "S" Then '//SUBDIRECTORA
                        mCONCEPTOSx.Item("45A").Total = (mCONCEPTOSx.Item("45A").Cap1 / Dias_mes_Complement) * dias_reales_para_pago
                    End If
                End If
            Else
                If mTRABAJADORx.ClaveCompania.Trim = "006" Then  '//CLINICA DE OJOS
                    If mTRABAJADORx.CategoriaFactor.Trim = "C" Then ' ASESOR CAPTURISTA
                        ' This branch replaces the per-worker cap from above with
                        ' gPARAMS02.SalarioMinimoDf times paid days, rounded to whole units.
                        salario_minimo = gPARAMS02.SalarioMinimoDf * dias_reales_para_pago
                        salario_minimo = System.Math.Round(salario_minimo, 0)
                        ' 10% of the daily wage per paid day, capped at the cap above; for example
                        ' SueldoDiario 400 over 14 days gives 560, while SueldoDiario 3000 gives
                        ' 4200, which with a cap of 3500 becomes 3500.
                        mCONCEPTOSx.Item("45A").Total = (mTRABAJADORx.SueldoDiario * 0.1) * dias_reales_para_pago
                        If mCONCEPTOSx.Item("45A").Total > salario_minimo Then
                            mCONCEPTOSx.Item("45A").Total = salario_minimo
                        End If
                    End If
                End If
            End If

            ' PGR1 is a running sum and is not reset here, so calling this method twice adds 45A
            ' twice.
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("45A").Total

            ' Nothing is exempt, so Gravado always equals Total.
            mCONCEPTOSx.Item("45A").Exento = 0
            mCONCEPTOSx.Item("45A").Gravado = mCONCEPTOSx.Item("45A").Total - mCONCEPTOSx.Item("45A").Exento

        Catch ex As Exception
            ' The error is only shown; the method still returns normally and later steps keep
            ' running.
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Under Option Strict Off a numeric capture is used as a condition, and any nonzero value
    ''' counts as True, so the first nonzero of Cap1, Cap2, Cap3 wins. Cap1 is days paid at 40% of
    ''' the daily wage (SueldoDiario 500 and Cap1 3 gives 600), Cap2 is days at the full wage, and
    ''' Cap3 is a fixed amount. If all three are zero, Total keeps whatever it already held, and
    ''' that value is still added to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR

            If mCONCEPTOSx.Item("46").Cap1 Then
                mCONCEPTOSx.Item("46").Total = mTRABAJADORx.SueldoDiario * 0.4 * mCONCEPTOSx.Item("46").Cap1
            ElseIf mCONCEPTOSx.Item("46").Cap2 Then
                mCONCEPTOSx.Item("46").Total = mTRABAJADORx.SueldoDiario * mCONCEPTOSx.Item("46").Cap2
            ElseIf mCONCEPTOSx.Item("46").Cap3 Then
                mCONCEPTOSx.Item("46").Total = mCONCEPTOSx.Item("46").Cap3
            End If

            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("46").Total
            mCONCEPTOSx.Item("46").Exento = 0
            mCONCEPTOSx.Item("46").Gravado = mCONCEPTOSx.Item("46").Total - mCONCEPTOSx.Item("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the first nonzero capture unchanged into Total. A negative capture is nonzero too, so
    ''' it is copied and lowers PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSx.Item("50").Cap1 Then
                mCONCEPTOSx.Item("50").Total = mCONCEPTOSx.Item("50").Cap1
            ElseIf mCONCEPTOSx.Item("50").Cap2 Then
                mCONCEPTOSx.Item("50").Total = mCONCEPTOSx.Item("50").Cap2
            ElseIf mCONCEPTOSx.Item("50").Cap3 Then
                mCONCEPTOSx.Item("50").Total = mCONCEPTOSx.Item("50").Cap3
            End If
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("50").Total
            mCONCEPTOSx.Item("50").Exento = 0
            mCONCEPTOSx.Item("50").Gravado = mCONCEPTOSx.Item("50").Total - mCONCEPTOSx.Item("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same capture precedence as item 50: the first nonzero of Cap1, Cap2, Cap3 becomes
    ''' the Total, which is then added fully taxable to PGR1.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOSx.Item("56B").Cap1 Then
                mCONCEPTOSx.Item("56B").Total = mCONCEPTOSx.Item("56B").Cap1
            ElseIf mCONCEPTOSx.Item("56B").Cap2 Then
                mCONCEPTOSx.Item("56B").Total = mCONCEPTOSx.Item("56B").Cap2
            ElseIf mCONCEPTOSx.Item("56B").Cap3 Then
                mCONCEPTOSx.Item("56B").Total = mCONCEPTOSx.Item("56B").Cap3
            End If
            mCONCEPTOSx.Item("PGR1").Total += mCONCEPTOSx.Item("56B").Total
            mCONCEPTOSx.Item("56B").Exento = 0
            mCONCEPTOSx.Item("56B").Gravado = mCONCEPTOSx.Item("56B").Total - mCONCEPTOSx.Item("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region

#Region "ISR SEGÚN TABLAS BASES GRAVABLES"

    ''' <summary>
    ''' Taxes items 08A, 31 and 31A whose Reglamento is 86 at an average rate. Each amount is turned
    ''' into a monthly share (amount / 365 * 30.4) and added to a 30-day wage. The extra ISPT this
    ''' causes, divided by the share, gives a rate that is applied to the full amount. Example: wage
    ''' 9000 and PTU 7300 give a share of 608; if ISPT(9608) - ISPT(9000) = 100, the rate is about
    ''' 0.1645 and the tax is about 1200.66.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first object holds the tax on the plain monthly wage and is computed once. The
        ' second is recomputed for each item on wage plus share, so every difference is measured
        ' against the same base.
        Dim oCalculoDibnConPTU_o_31_Grav As New CLS_IMPUESTOS
        Dim oCalculoDibnConPTU_o_31_Grav_SUMADOS As New CLS_IMPUESTOS
        Dim ISR As New CLS_IMPUESTOS
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO

            Dim dias_mes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODOx.FechaInicial), DateAndTime.Month(mPERIODOx.FechaInicial))
            ' Always 30 days, whatever the month's length; for example 300 * 30 = 9000.
            Dim sueldo_mensual As Double = mTRABAJADORx.SueldoDiario * 30

            Dim iTotalGravadoPtu As Double = 0
            Dim iTotalGravadoExtraordinaria As Double = 0

            '//ISR DEL SUELDO NORMAL
            oCalculoDibnConPTU_o_31_Grav.CalculoReglamento113_(sueldo_mensual)
            Dim PTU_DIAS_A_OBTENER As Double
            Dim PTU_GRAV_DE_LA_GRATIFICACION As Double
            Dim SUELDO_NORMAL_MAS_PTU As Double
            Dim ISR_DEL_SUELDO_NORMAL_MAS_PTU As Double
            Dim TASA_PROMEDIO As Double
            Dim I_S_P_T As Double
            ' A captured 51B skips the whole calculation and uses Cap1 as the tax.
            If mCONCEPTOSx.Item("51B").Capturado Then
                mCONCEPTOSx.Item("51B").Total = mCONCEPTOSx.Item("51B").Cap1
            Else
                '//CALCULO DE PTU GRAVABLE
                If mCONCEPTOSx.Item("08A").Reglamento = 86 Then
                    PTU_GRAV_DE_LA_GRATIFICACION = mCONCEPTOSx.Item("08A").Total
                    ' For example 7300 / 365 * 30.4 = 608.
                    PTU_DIAS_A_OBTENER = PTU_GRAV_DE_LA_GRATIFICACION / 365 * 30.4
                    SUELDO_NORMAL_MAS_PTU = sueldo_mensual + PTU_DIAS_A_OBTENER
                    oCalculoDibnConPTU_o_31_Grav_SUMADOS.CalculoReglamento113_(SUELDO_NORMAL_MAS_PTU)
                    ISR_DEL_SUELDO_NORMAL_MAS_PTU = oCalculoDibnConPTU_o_31_Grav_SUMADOS.ISPT - oCalculoDibnConPTU_o_31_Grav.ISPT
                    ' A zero amount gives a zero share; this branch avoids dividing by it and adds
                    ' no tax.
                    If PTU_DIAS_A_OBTENER = 0 Then
                        TASA_PROMEDIO = 0
                        I_S_P_T = 0
                        iTotalGravadoPtu = 0
                    Else
                        TASA_PROMEDIO = ISR_DEL_SUELDO_NORMAL_MAS_PTU / PTU_DIAS_A_OBTENER
                        I_S_P_T = PTU_GRAV_DE_LA_GRATIFICACION * TASA_PROMEDIO
                        iTotalGravadoPtu = I_S_P_T
                    End If
                Else
                    iTotalGravadoPtu = 0
                End If

                'CALCULO DE EXTRAORDINARIA
                If mCONCEPTOSx.Item("31").Reglamento = 86 Then
                    ' For item 31 only the part above EX31 is taxed, floored at 0. For example
                    ' 5000 - 2000 = 3000, but with EX31 at 6000 the result is 0 and the zero
                    ' branch applies.
                    PTU_GRAV_DE_LA_GRATIFICACION = System.Math.Max(0, mCONCEPTOSx.Item("31").Total - mCONCEPTOSx.Item("EX31").Total)
                    PTU_DIAS_A_OBTENER = PTU_GRAV_DE_LA_GRATIFICACION / 365 * 30.4
                    SUELDO_NORMAL_MAS_PTU = sueldo_mensual + PTU_DIAS_A_OBTENER
                    oCalculoDibnConPTU_o_31_Grav_SUMADOS.CalculoReglamento113_(SUELDO_NORMAL_MAS_PTU)
                    ISR_DEL_SUELDO_NORMAL_MAS_PTU = oCalculoDibnConPTU_o_31_Grav_SUMADOS.ISPT - oCalculoDibnConPTU_o_31_Grav.ISPT
                    If PTU_DIAS_A_OBTENER = 0 Then
                        TASA_PROMEDIO = 0
                        I_S_P_T = 0
                        iTotalGravadoExtraordinaria = iTotalGravadoExtraordinaria + 0
                    Else
                        TASA_PROMEDIO = ISR_DEL_SUELDO_NORMAL_MAS_PTU / PTU_DIAS_A_OBTENER
                        I_S_P_T = PTU_GRAV_DE_LA_GRATIFICACION * TASA_PROMEDIO
                        iTotalGravadoExtraordinaria = iTotalGravadoExtraordinaria + I_S_P_T
                    End If
                Else
                    iTotalGravadoExtraordinaria = iTotalGravadoExtraordinaria + 0
                End If
                ' Item 31A is taxed on its full total, with no exempt part, and adds to the same
                ' extraordinary sum as item 31.
                If mCONCEPTOSx.Item("31A").Reglamento = 86 Then
                    PTU_GRAV_DE_LA_GRATIFICACION = mCONCEPTOSx.Item("31A").Total
                    PTU_DIAS_A_OBTENER = PTU_GRAV_DE_LA_GRATIFICACION / 365 * 30.4
                    SUELDO_NORMAL_MAS_PTU = sueldo_mensual + PTU_DIAS_A_OBTENER
                    oCalculoDibnConPTU_o_31_Grav_SUMADOS.CalculoReglamento113_(SUELDO_NORMAL_MAS_PTU)
                    ISR_DEL_SUELDO_NORMAL_MAS_PTU = oCalculoDibnConPTU_o_31_Grav_SUMADOS.ISPT - oCalculoDibnConPTU_o_31_Grav.ISPT
                    If PTU_DIAS_A_OBTENER = 0 Then
                        TASA_PROMEDIO = 0
                        I_S_P_T = 0
                        iTotalGravadoExtraordinaria = iTotalGravadoExtraordinaria + 0
                    Else
                        TASA_PROMEDIO = ISR_DEL_SUELDO_NORMAL_MAS_PTU / PTU_DIAS_A_OBTENER
                        I_S_P_T = PTU_GRAV_DE_LA_GRATIFICACION * TASA_PROMEDIO
                        iTotalGravadoExtraordinaria = iTotalGravadoExtraordinaria + I_S_P_T
                    End If
                Else
                    iTotalGravadoExtraordinaria = iTotalGravadoExtraordinaria + 0
                End If

                ' 51B is the sum of the extraordinary tax and the PTU tax.
                mCONCEPTOSx.Item("51B").Total = iTotalGravadoExtraordinaria + iTotalGravadoPtu
                ' The combined tax is floored at 0, in case an item's share is negative.
                If mCONCEPTOSx.Item("51B").Total < 0 Then
                    mCONCEPTOSx.Item("51B").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "ISR "

    ''' <summary>
    ''' Looks up tax and subsidy for PGR1 as it stands, with no monthly accumulation or projection,
    ''' in the tables named by the period's Tabla_Ispt. When PGR1 is not positive both are 0, the
    ''' net is 0, and neither 51 nor 51A is assigned, so both keep their earlier totals.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO

            Dim granParaISR As Double = mCONCEPTOSx.Item("PGR1").Total
            Dim impuesto As Double = 0
            Dim credito As Double = 0

            If granParaISR > 0 Then
                impuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODOx.Tabla_Ispt.Trim, granParaISR)
                credito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODOx.Tabla_Ispt.Trim, granParaISR)
            End If

            mCONCEPTOSx.Item("IMP1").Total = impuesto
            mCONCEPTOSx.Item("CRED").Total = credito

            Dim result As Double = mCONCEPTOSx.Item("IMP1").Total - mCONCEPTOSx.Item("CRED").Total

            If result > 0 Then
                mCONCEPTOSx.Item("51").Total = result
                mCONCEPTOSx.Item("51A").Total = 0
            ElseIf result < 0 Then
                mCONCEPTOSx.Item("51").Total = 0
                ' A negative net (credit above tax) is prorated by DNOM over the period's days;
                ' for example -200 with Dias 15 and DNOM 12 gives -160.
                result = (result / mPERIODOx.Dias) * mCONCEPTOSx.Item("DNOM").Total
                mCONCEPTOSx.Item("51A").Total = result
            End If

            ' A captured 51 overrides the table result and clears 51A. The 51A capture is checked
            ' afterwards, so it wins when both are captured.
            If mCONCEPTOSx.Item("51").Capturado Then
                mCONCEPTOSx.Item("51A").Total = 0
                If mCONCEPTOSx.Item("51").Cap1 Then
                    mCONCEPTOSx.Item("51").Total = mCONCEPTOSx.Item("51").Cap1
                ElseIf mCONCEPTOSx.Item("51").Cap2 Then
                    mCONCEPTOSx.Item("51").Total = mCONCEPTOSx.Item("51").Cap2
                ElseIf mCONCEPTOSx.Item("51").Cap3 Then
                    mCONCEPTOSx.Item("51").Total = mCONCEPTOSx.Item("51").Cap3
                End If
            End If

            If mCONCEPTOSx.Item("51A").Capturado Then
                mCONCEPTOSx.Item("51").Total = 0
                If mCONCEPTOSx.Item("51A").Cap1 Then
                    mCONCEPTOSx.Item("51A").Total = mCONCEPTOSx.Item("51A").Cap1
                ElseIf mCONCEPTOSx.Item("51A").Cap2 Then
                    mCONCEPTOSx.Item("51A").Total = mCONCEPTOSx.Item("51A").Cap2
                ElseIf mCONCEPTOSx.Item("51A").Cap3 Then
                    mCONCEPTOSx.Item("51A").Total = mCONCEPTOSx.Item("51A").Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works per month. In the last period of the month (IsMesFin) the month's accumulated PGR1
    ''' plus this period's is taxed on the monthly table, less tax already withheld. In other
    ''' periods that sum is projected per paid day to DiasProyecta days, taxed, and scaled back to
    ''' the paid days. The credit follows the same two paths.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES



            Dim nLimiteInferior As Double
            Dim nCuota As Double
            Dim nTasa As Double
            Dim impuesto As Double
            Dim cred As Double
            Dim Result As Double
            Dim N_DIAS_QUE_PROYECTA As Double = gPARAMS02.DiasProyecta

            Dim dias_reales_para_pago As Double
            ' This day count differs from p_45A: it adds DIASC, subtracts DAUS and DINCAP, and
            ' leaves out DIASO; for example 15 - (1 + 2) = 12.
            dias_reales_para_pago = mCONCEPTOSx.Item("DVIG").Total + _
                                          mCONCEPTOSx.Item("SEPD").Total + _
                                              mCONCEPTOSx.Item("DPEND").Total + _
                                                mCONCEPTOSx.Item("DVAC").Total + _
                                                    mCONCEPTOSx.Item("DIASC").Total
            dias_reales_para_pago = dias_reales_para_pago - (mCONCEPTOSx.Item("DAUS").Total + mCONCEPTOSx.Item("DINCAP").Total)

            Dim dias_reales_para_pago_ANTERIORES As Double = mANUALESx.Item("DVIG").AcumuladoMensual + _
                                      mANUALESx.Item("SEPD").AcumuladoMensual + _
                                          mANUALESx.Item("DPEND").AcumuladoMensual + _
                                            mANUALESx.Item("DVAC").AcumuladoMensual + _
                                                mANUALESx.Item("DIASC").AcumuladoMensual
            dias_reales_para_pago_ANTERIORES = dias_reales_para_pago_ANTERIORES - (mANUALESx.Item("DAUS").AcumuladoMensual - mANUALESx.Item("DINCAP").AcumuladoMensual)


            ' When PGR1 is not positive, IMP1, SUBS and CRED are zeroed. The net is then 0, so 51
            ' and 51A keep their earlier totals.
            If mCONCEPTOSx.Item("PGR1").Total > 0 Then
                '=======================================================================================
                '==============================[ GRAVADO ]==============================================
                Dim granParaISR As Double

                ' For example, 12000 accumulated plus 6000 now gives a base of 18000.
                If mPERIODOx.IsMesFin Then  ' Se suma el gravado desde el dia 1 hasta el dia final
                    granParaISR = IIf(dias_reales_para_pago > 0, mANUALESx.Item("PGR1").AcumuladoMensual + mCONCEPTOSx.Item("PGR1").Total, 0)
                Else
                    ' Projects per paid day: with nothing accumulated, 6000 now, 15 days and
                    ' DiasProyecta 30.4, the base is 6000 / 15 * 30.4 = 12160. IIf evaluates both
                    ' branches, but Double division by zero does not throw, so zero days still
                    ' yield 0.
                    granParaISR = IIf(dias_reales_para_pago > 0, _
                                    ((mANUALESx.Item("PGR1").AcumuladoMensual + mCONCEPTOSx.Item("PGR1").Total) / dias_reales_para_pago) * N_DIAS_QUE_PROYECTA, _
                                        0)
                End If

                ' A nonzero capture replaces both the stored PGR1 and the base, skipping the
                ' accumulation and projection above.
                If mCONCEPTOSx.Item("PGR1").Cap1 Then
                    mCONCEPTOSx.Item("PGR1").Total = mCONCEPTOSx.Item("PGR1").Cap1
                    granParaISR = mCONCEPTOSx.Item("PGR1").Total
                ElseIf mCONCEPTOSx.Item("PGR1").Cap2 Then
                    mCONCEPTOSx.Item("PGR1").Total = mCONCEPTOSx.Item("PGR1").Cap2
                    granParaISR = mCONCEPTOSx.Item("PGR1").Total
                ElseIf mCONCEPTOSx.Item("PGR1").Cap3 Then
                    mCONCEPTOSx.Item("PGR1").Total = mCONCEPTOSx.Item("PGR1").Cap3
                    granParaISR = mCONCEPTOSx.Item("PGR1").Total
                End If

                ' Table 113 supplies the lower limit, fixed fee and percentage for the tax; the
                ' CuotaFija of table 115 is the credit.
                Dim mTablas As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(granParaISR)
                Dim mSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(granParaISR)
                Dim mCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(granParaISR)

                nLimiteInferior = mTablas.LimiteInferior
                nCuota = mTablas.CuotaFija

                ' The table percentage is turned into a fraction, for example 10 becomes 0.10.
                nTasa = mTablas.Excedente / 100

                ' Tax = (base - lower limit) * rate + fee; for example (12160 - 10000) * 0.10 +
                ' 500 = 716.
                impuesto = ((granParaISR - nLimiteInferior) * nTasa) + nCuota
                ' At month end the tax already withheld this month is subtracted. Otherwise the
                ' projected tax is scaled back to the paid days, for example 716 / 30.4 * 15 ≈
                ' 353.29.
                If mPERIODOx.IsMesFin Then
                    impuesto = impuesto - mANUALESx.Item("IMP1").AcumuladoMensual
                Else
                    impuesto = (impuesto / N_DIAS_QUE_PROYECTA) * dias_reales_para_pago
                End If

                mCONCEPTOSx.Item("IMP1").Total = impuesto
                ' A captured IMP1 uses Cap1 only.
                If mCONCEPTOSx.Item("IMP1").Capturado Then mCONCEPTOSx.Item("IMP1").Total = mCONCEPTOSx.Item("IMP1").Cap1


                ' SUBS is always 0 in this method.
                mCONCEPTOSx.Item("SUBS").Total = 0


                ' At month end the credit already given this month is subtracted and the remainder
                ' is prorated by paid days over the period's days. Otherwise the credit is
                ' prorated over DiasProyecta.
                cred = mCredito.CuotaFija
                If mPERIODOx.IsMesFin Then
                    cred = cred - mANUALESx.Item("CRED").AcumuladoMensual
                    cred = (cred / mPERIODOx.Dias) * dias_reales_para_pago
                Else
                    cred = (cred / N_DIAS_QUE_PROYECTA) * dias_reales_para_pago
                End If
                mCONCEPTOSx.Item("CRED").Total = cred
                If mCONCEPTOSx.Item("CRED").Capturado Then mCONCEPTOSx.Item("CRED").Total = mCONCEPTOSx.Item("CRED").Cap1

            Else
                mCONCEPTOSx.Item("IMP1").Total = 0
                mCONCEPTOSx.Item("SUBS").Total = 0
                mCONCEPTOSx.Item("CRED").Total = 0
            End If

            ' A positive net goes to 51 and a negative one, kept negative, goes to 51A. A net of
            ' exactly 0 leaves both untouched.
            Result = mCONCEPTOSx.Item("IMP1").Total - mCONCEPTOSx.Item("CRED").Total
            If Result > 0 Then
                mCONCEPTOSx.Item("51").Total = Result
                mCONCEPTOSx.Item("51A").Total = 0
            ElseIf Result < 0 Then
                mCONCEPTOSx.Item("51").Total = 0
                mCONCEPTOSx.Item("51A").Total = Result
            End If

            ' A negative IMP1, for example when more tax was withheld earlier in the month than is
            ' due, is moved as a positive amount into 800 (-120 becomes 120), and 51 and 51A are
            ' cleared.
            If mCONCEPTOSx.Item("IMP1").Total < 0 Then
                mCONCEPTOSx.Item("800").Total = mCONCEPTOSx.Item("IMP1").Total * -1
                mCONCEPTOSx.Item("51").Total = 0
                mCONCEPTOSx.Item("51A").Total = 0
            End If

            ' Captures here use Cap1 only. 51A is checked last, so it wins when both are captured.
            If mCONCEPTOSx.Item("51").Capturado Then
                mCONCEPTOSx.Item("51").Total = mCONCEPTOSx.Item("51").Cap1
                mCONCEPTOSx.Item("51A").Total = 0
            End If

            If mCONCEPTOSx.Item("51A").Capturado Then
                mCONCEPTOSx.Item("51").Total = 0
                mCONCEPTOSx.Item("51A").Total = mCONCEPTOSx.Item("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Spreads the monthly tax evenly over the periods still left in the month. This period's PGR1
    ''' is repeated for each remaining period and added to the month's accumulated PGR1. Tax and
    ''' credit on that monthly base, less what was already accumulated, are then divided by the
    ''' number of remaining periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSx As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADORx As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODOx As CLS_PERIODO = mPERIODO
            Dim mANUALESx As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim nLimiteInferior As Double
            Dim nCuota As Double
            Dim nTasa As Double
            Dim impuesto As Double
            Dim cred As Double
            Dim Result As Double

            ' Counts the remaining periods including the current one; for example 4 in the month
            ' with the current at 2 gives 3. It is clamped to 1 so the divisions below never use
            ' zero or a negative count.
            Dim nSecuencias As Integer = mPERIODOx.SecuenciasMes - mPERIODOx.SecuenciaActual + 1
            If nSecuencias <= 0 Then
                nSecuencias = 1
            End If

            Dim granMes As Double
            ' A captured PGR1 is taken as the whole monthly base, without adding the accumulated
            ' amount.
            If mCONCEPTOSx.Item("PGR1").Capturado Then
                mCONCEPTOSx.Item("PGR1").Total = mCONCEPTOSx.Item("PGR1").Cap1
                granMes = mCONCEPTOSx.Item("PGR1").Total
            Else
                ' For example 5000 * 3 + 5000 accumulated = 20000.
                granMes = (mCONCEPTOSx.Item("PGR1").Total * nSecuencias) + _
                                            (mANUALESx.Item("PGR1").AcumuladoMensual)
            End If

            ' This tests the stored PGR1 total, not the projected monthly base.
            If mCONCEPTOSx.Item("PGR1").Total > 0 Then
                '=======================================================================================
                '==============================[ GRAVADO ]==============================================
                Dim mTablas As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(granMes)
                Dim mSubsidio As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(granMes)
                Dim mCredito As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(granMes)

                If mCONCEPTOSx.Item("IMP1").Capturado Then
                    mCONCEPTOSx.Item("IMP1").Total = mCONCEPTOSx.Item("IMP1").Cap1
                Else
                    nLimiteInferior = mTablas.LimiteInferior
                    nCuota = mTablas.CuotaFija
                    nTasa = mTablas.Excedente / 100
                    impuesto = ((granMes - nLimiteInferior) * nTasa) + nCuota
                    ' For example a monthly tax of 2000 less 400 already withheld gives 1600,
                    ' which becomes 533.33 per period after the division below.
                    mCONCEPTOSx.Item("IMP1").Total = impuesto - mANUALESx.Item("IMP1").AcumuladoMensual
                End If

                ' A captured CRED is still divided by the remaining periods below, as is a
                ' captured IMP1.
                If mCONCEPTOSx.Item("CRED").Capturado Then
                    mCONCEPTOSx.Item("CRED").Total = mCONCEPTOSx.Item("CRED").Cap1
                Else
                    cred = mCredito.CuotaFija
                    mCONCEPTOSx.Item("CRED").Total = cred - mANUALESx.Item("CRED").AcumuladoMensual
                End If

                mCONCEPTOSx.Item("IMP1").Total = mCONCEPTOSx.Item("IMP1").Total / nSecuencias
                mCONCEPTOSx.Item("CRED").Total = mCONCEPTOSx.Item("CRED").Total / nSecuencias

            Else
                mCONCEPTOSx.Item("IMP1").Total = 0
                mCONCEPTOSx.Item("CRED").Total = 0
                mCONCEPTOSx.Item("SUBS").Total = 0
            End If

            ' A positive net goes to 51 and a negative one to 51A. A net of 0 leaves both
            ' untouched.
            Result = mCONCEPTOSx.Item("IMP1").Total - mCONCEPTOSx.Item("CRED").Total
            If Result > 0 Then
                mCONCEPTOSx.Item("51").Total = Result
                mCONCEPTOSx.Item("51A").Total = 0
            ElseIf Result < 0 Then
                mCONCEPTOSx.Item("51").Total = 0
                mCONCEPTOSx.Item("51A").Total = Result
            End If


            ' A captured 51 takes the first nonzero of Cap1, Cap2, Cap3 and clears 51A. The 51A
            ' capture is applied after it and wins when both are captured.
            If mCONCEPTOSx.Item("51").Capturado Then
                If mCONCEPTOSx.Item("51").Cap1 Then
                    mCONCEPTOSx.Item("51").Total = mCONCEPTOSx.Item("51").Cap1
                ElseIf mCONCEPTOSx.Item("51").Cap2 Then
                    mCONCEPTOSx.Item("51").Total = mCONCEPTOSx.Item("51").Cap2
                ElseIf mCONCEPTOSx.Item("51").Cap3 Then
                    mCONCEPTOSx.Item("51").Total = mCONCEPTOSx.Item("51").Cap3
                End If
                mCONCEPTOSx.Item("51A").Total = 0
            End If

            If mCONCEPTOSx.Item("51A").Capturado Then
                If mCONCEPTOSx.Item("51A").Cap1 Then
                    mCONCEPTOSx.Item("51A").Total = mCONCEPTOSx.Item("51A").Cap1
                ElseIf mCONCEPTOSx.Item("51A").Cap2 Then
                    mCONCEPTOSx.Item("51A").Total = mCONCEPTOSx.Item("51A").Cap2
                ElseIf mCONCEPTOSx.Item("51A").Cap3 Then
                    mCONCEPTOSx.Item("51A").Total = mCONCEPTOSx.Item("51A").Cap3
                End If
                mCONCEPTOSx.Item("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
