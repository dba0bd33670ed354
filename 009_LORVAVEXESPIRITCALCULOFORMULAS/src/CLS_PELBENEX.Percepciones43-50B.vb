' Computes a set of payroll perception concepts for one worker by changing concept objects that
' live in shared collections keyed by string codes. Most methods follow one pattern. A concept
' marked Capturado takes a captured amount, often the first nonzero of Cap1, Cap2 and Cap3.
' Otherwise its Total is derived from balances, other concepts, gPARAMS02 settings or the
' gdtINCAPACIDADESANTI table. Each method then sets Exento and Gravado and may add into
' accumulator concepts such as PGR1, PSGR, EX46 and EX49. Order matters: p_44Z reads and then
' zeroes 44, 44A and 28, and p_46A fills 46B to 46D before their own methods split them. Each
' method catches its own errors and shows them in a message box.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CONSOFT.CORE
Imports System.Math

Partial Public Class CLS_PELBENEX
   Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, Total is the first nonzero of Cap1, Cap2, Cap3, or 0 if all are zero. For
    ''' example, Cap1 = 0 and Cap2 = 1500 give 1500. When not captured, Total is taken from the
    ''' Saldo of balance "54".
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lcCONCEPTO As CLS_CONCEPTO
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lMANUALES As CLS_COLLECTION_CONCEPTOS
            Dim lSALDOS As CLS_SALDOS_COLLECTION

            '/////////////////////////////////////////////////////////////////////////
            lTRABAJADOR = mTRABAJADOR

            lCONCEPTOS = mCONCEPTOS
            lMANUALES = mANUALES
            lSALDOS = mSALDOS

            lcCONCEPTO = lCONCEPTOS("44")
            If lcCONCEPTO.Capturado = True Then
                If lcCONCEPTO.Cap1 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap1
                ElseIf lcCONCEPTO.Cap2 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap2
                ElseIf lcCONCEPTO.Cap3 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap3
                Else
                    lcCONCEPTO.Total = 0
                End If
            Else
                ' With no "54" balance in the collection, Total is left as it was before this
                ' call.
                If Not (lSALDOS("54") Is Nothing) Then
                    lcCONCEPTO.Total = lSALDOS("54").Saldo
                End If
            End If

            ' Both parts are forced to zero whatever Total holds, so this concept adds nothing to
            ' the exempt or taxable sums.
            lcCONCEPTO.Exento = 0
            lcCONCEPTO.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as p_44, but for concept "44A" and balance "54A". A missing "54A" balance leaves
    ''' Total unchanged, and Exento and Gravado always end at zero.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lcCONCEPTO As CLS_CONCEPTO
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lMANUALES As CLS_COLLECTION_CONCEPTOS
            Dim lSALDOS As CLS_SALDOS_COLLECTION

            '/////////////////////////////////////////////////////////////////////////
            lTRABAJADOR = mTRABAJADOR

            lCONCEPTOS = mCONCEPTOS
            lMANUALES = mANUALES
            lSALDOS = mSALDOS

            lcCONCEPTO = lCONCEPTOS("44A")
            If lcCONCEPTO.Capturado = True Then
                If lcCONCEPTO.Cap1 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap1
                ElseIf lcCONCEPTO.Cap2 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap2
                ElseIf lcCONCEPTO.Cap3 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap3
                Else
                    lcCONCEPTO.Total = 0
                End If
            Else
                If Not (lSALDOS("54A") Is Nothing) Then
                    lcCONCEPTO.Total = lSALDOS("54A").Saldo
                End If
            End If

            lcCONCEPTO.Exento = 0
            lcCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, Total is the annual accumulation of concept 54 minus half of concept 71's
    ''' current Total. For example, 12000 and 800 give 12000 - 400 = 11600. Concept 71 must already
    ''' hold this period's Total. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lcCONCEPTO As CLS_CONCEPTO
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lMANUALES As CLS_COLLECTION_CONCEPTOS
            Dim lSALDOS As CLS_SALDOS_COLLECTION

            '/////////////////////////////////////////////////////////////////////////
            lTRABAJADOR = mTRABAJADOR

            lCONCEPTOS = mCONCEPTOS
            lMANUALES = mANUALES
            lSALDOS = mSALDOS

            lcCONCEPTO = lCONCEPTOS("43")
            If lcCONCEPTO.Capturado = True Then
                If lcCONCEPTO.Cap1 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap1
                ElseIf lcCONCEPTO.Cap2 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap2
                ElseIf lcCONCEPTO.Cap3 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap3
                Else
                    ' A captured concept whose three captures are all zero ends with a zero Total.
                    lcCONCEPTO.Total = 0
                End If
            Else
                lcCONCEPTO.Total = lCONCEPTOS("54").AcumuladoAnual - (lCONCEPTOS("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes into "43A". It uses the same derivation and the same source concepts, 54 and 71, as
    ''' p_43. Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lcCONCEPTO As CLS_CONCEPTO
            Dim lTRABAJADOR As CLS_TRABAJADORc
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lMANUALES As CLS_COLLECTION_CONCEPTOS
            Dim lSALDOS As CLS_SALDOS_COLLECTION

            '/////////////////////////////////////////////////////////////////////////
            lTRABAJADOR = mTRABAJADOR

            lCONCEPTOS = mCONCEPTOS
            lMANUALES = mANUALES
            lSALDOS = mSALDOS

            lcCONCEPTO = lCONCEPTOS("43A")
            If lcCONCEPTO.Capturado = True Then
                If lcCONCEPTO.Cap1 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap1
                ElseIf lcCONCEPTO.Cap2 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap2
                ElseIf lcCONCEPTO.Cap3 <> 0 Then
                    lcCONCEPTO.Total = lcCONCEPTO.Cap3
                Else
                    lcCONCEPTO.Total = 0
                End If
            Else
                lcCONCEPTO.Total = lCONCEPTOS("54").AcumuladoAnual - (lCONCEPTOS("71").Total / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, takes the first nonzero capture. With all three captures at zero there is no
    ''' else branch, so Total keeps its prior value. When not captured, Total is the sum of 44, 44A
    ''' and 28. For example, 3000 + 3000 + 250 gives 6250. Those sources are then zeroed, so this
    ''' must run after they are computed. A second uncaptured run in the same pass would yield 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cCONCEPTO As CLS_CONCEPTO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            '*****************************************************************************************************************
            'TOTAL
            '*****************************************************************************************************************
            cCONCEPTOS = mCONCEPTOS
            cCONCEPTO = cCONCEPTOS("44Z")
            If cCONCEPTO.Capturado = True Then
                If cCONCEPTO.Cap1 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap1
                ElseIf cCONCEPTO.Cap2 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap2
                ElseIf cCONCEPTO.Cap3 <> 0 Then
                    cCONCEPTO.Total = cCONCEPTO.Cap3
                End If
            Else
                cCONCEPTO.Total = cCONCEPTOS("44").Total + cCONCEPTOS("44A").Total + cCONCEPTOS("28").Total
            End If

            ' The sources are zeroed in both branches, so when 44Z is captured their computed
            ' amounts are dropped rather than added on top.
            cCONCEPTOS("44").Total = 0
            cCONCEPTOS("44A").Total = 0
            cCONCEPTOS("28").Total = 0

            cCONCEPTO.Exento = 0
            cCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the amount for concept 45 from payable days and a type-dependent rule, caps it at a
    ''' monthly amount, and limits its exempt part by a monthly limit net of exemption already used.
    ''' The taxable remainder is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Try
            Dim lcPERIOD As CLS_PERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lMANUAL As CLS_COLLECTION_CONCEPTOS
            Dim TeDias As Double
            Dim Monto As Double
            Dim Gravado As Double
            Dim Limite As Double
            Dim LimiteMensual As Double
            Dim UMA_Importe As Double
            Dim Valor As Double
            Dim Exento As Double
            Dim iDiasMes As Integer
            Dim MontoMensual As Double

            '/////////////////////////////////////////////////////////////////////////
            lcPERIOD = mPERIODO
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lMANUAL = mANUALES

            ' Month length comes from the period's start date. For example, a period starting in
            ' February of a leap year gives 29, and this divisor prorates the monthly amounts.
            iDiasMes = Date.DaysInMonth(Year(lcPERIOD.FechaInicial), Month(lcPERIOD.FechaInicial))

            ' The paid-day count starts as the sum of these day concepts for the period.
            TeDias = lCONCEPTOS("DNOM").Total + _
            lCONCEPTOS("DVAC").Total + _
            lCONCEPTOS("DFXV").Total + _
            lCONCEPTOS("DPEND").Total + _
            lCONCEPTOS("DIASC").Total + _
            lCONCEPTOS("DIASZ").Total + _
            lCONCEPTOS("SEPD").Total

            ' Workers whose type does not start with "S" also lose incapacity days DINCAP, DIASM
            ' and DIAST. Types starting with "S" keep them. An empty type gives "" from Mid, which
            ' is not "S", so those days are deducted.
            If Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" Then
                TeDias = TeDias - (lCONCEPTOS("DINCAP").Total + _
                                   lCONCEPTOS("DIASM").Total + _
                                   lCONCEPTOS("DIAST").Total)
            End If

            ' These absences are deducted for every worker type. If deductions exceed the sum,
            ' TeDias goes negative, Monto ends up not above zero, and nothing is written at the
            ' end.
            TeDias = TeDias - lCONCEPTOS("DIASF").Total
            TeDias = TeDias - lCONCEPTOS("DIASJ").Total
            TeDias = TeDias - lCONCEPTOS("DIASP").Total 'PENDIENTE
            TeDias = TeDias - lCONCEPTOS("DIASR").Total 'MUERTE HOMBRE
            TeDias = TeDias - lCONCEPTOS("DIASS").Total 'MUERTE MUJER
            TeDias = TeDias - lCONCEPTOS("DIASX").Total 'FACULTATIVO SFP

            ' Two independent choices. AplicaUma, matched exactly against "SI", picks the base for
            ' the payable cap. The Exento_UMA flag picks the base for the exemption limit.
            UMA_Importe = IIf(lCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Limite = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Uses 30.4 days per month. For example, UMA_Importe 100, iDiasMes 30 and TeDias 15
            ' give 3040 / 30 * 15 = 1520 as MontoMensual.
            LimiteMensual = UMA_Importe * 30.4

            MontoMensual = LimiteMensual / iDiasMes * TeDias 'XQ EL SALDO SE TIENE QUE PAGAR TODOS LOS MESES

            ' The exemption limit is rebuilt from Limite and reduced by the exemption already
            ' accumulated this month in EX49. For example, 100 * 30.4 = 3040, minus 1000 already
            ' used, leaves 2040.
            LimiteMensual = Limite * 30.4

            LimiteMensual = LimiteMensual - lMANUAL("EX49").AcumuladoMensual

            ' Clamped at zero, so once the month's exemption is used up, all further amount is
            ' taxable.
            LimiteMensual = IIf(LimiteMensual <= 0, 0, LimiteMensual)

            ' A captured Cap1 is taken as the amount without the MontoMensual cap. Only its exempt
            ' part is limited.
            If lCONCEPTOS("45").Capturado = True Then
                Monto = lCONCEPTOS("45").Cap1
                If Monto > LimiteMensual Then
                    Exento = LimiteMensual
                Else
                    Exento = Monto
                End If
            Else
                Monto = 0
                ' Total is reset first, and the paid-day count is stored in Cap3 of concept 45.
                lCONCEPTOS("45").Total = 0
                lCONCEPTOS("45").Cap3 = TeDias 'XQ EL SALDO SE PAGA TODO EL TIEMPO

                Valor = 0
                ' Type "S" prorates the fixed parameter ValesDespensaSc by days. Other types use
                ' the parameter as a factor on daily wage times days. For example, SueldoDiario
                ' 500, 15 days and factor 0.1 give 750.
                If Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Valor = gPARAMS02.ValesDespensaSc
                    Monto = Valor / iDiasMes * TeDias
                Else
                    Valor = gPARAMS02.ValesDespensaCp
                    Monto = lTRABAJADOR.SueldoDiario * TeDias * Valor
                End If

                ' Whatever the rule, the amount never exceeds the prorated MontoMensual. In the
                ' example above, that cap is 1520.
                If Monto > MontoMensual Then Monto = MontoMensual

                If Monto > LimiteMensual Then
                    Exento = LimiteMensual
                Else
                    Exento = Monto
                End If
            End If

            ' Nothing is written unless the amount is positive. A captured Cap1 of zero or less
            ' therefore leaves concept 45's Total as it stood.
            If Monto > 0 Then
                lCONCEPTOS("45").Total = Monto
                ' EX49 is overwritten, not added to, with this exempt amount.
                lCONCEPTOS("EX49").Total = Exento 'CONSTANTE EXENTO ACU_ANUAL <=> ACUMULADOR EXENTO
                lCONCEPTOS("45").Exento = Exento

                ' Only the taxable part goes to PSGR. For example, Monto 2500 with Exento 2040
                ' adds 460, and Monto 1520 with Exento 1520 adds 0. Gravado of 45 is not set here.
                lCONCEPTOS("PSGR").Total += lCONCEPTOS("45").Total - lCONCEPTOS("45").Exento
            End If
        Catch ex As Exception
            ' lTRABAJADOR is declared outside the Try so the worker key can be shown in the
            ' message.
            MessageBox.Show("p_45_ValesDespensa_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs only when gPARAMS02.Subsidio_Incap is nonzero and ignores the Capturado flag. Cap1
    ''' counts days at 40% of the daily wage, Cap2 counts days at the full daily wage, and Cap3 is a
    ''' direct amount. For example, SueldoDiario 400 and Cap1 5 give 400 * 0.4 * 5 = 800. With all
    ''' captures zero, Total is unchanged. A setting of 1 makes the amount fully taxable, 2 makes it
    ''' fully exempt, and any other value leaves Exento and Gravado untouched.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc

            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap = 0 Then Exit Function

            'CAPTURADO
            If lCONCEPTOS("46").Cap1 <> 0 Then '40.00%
                lCONCEPTOS("46").Total = lTRABAJADOR.SueldoDiario * 0.4 * lCONCEPTOS("46").Cap1
            ElseIf lCONCEPTOS("46").Cap2 <> 0 Then '100.00%
                lCONCEPTOS("46").Total = lTRABAJADOR.SueldoDiario * lCONCEPTOS("46").Cap2
            ElseIf lCONCEPTOS("46").Cap3 <> 0 Then 'IMPORTE
                lCONCEPTOS("46").Total = lCONCEPTOS("46").Cap3
            End If

            If gPARAMS02.Subsidio_Incap = 1 Then
                lCONCEPTOS("46").Exento = 0
                lCONCEPTOS("46").Gravado = lCONCEPTOS("46").Total
            End If

            If gPARAMS02.Subsidio_Incap = 2 Then
                lCONCEPTOS("46").Exento = lCONCEPTOS("46").Total
                lCONCEPTOS("46").Gravado = 0
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 46A is captured, only its own Total is set from Cap1. Otherwise the first incapacity
    ''' row for the worker is read from gdtINCAPACIDADESANTI. Its duration, type and classification
    ''' split the amount among 46A to 46D. Doubling single quotes keeps the key inside the Select
    ''' filter's string literal.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc

            Dim lcIncap() As DataRow
            Dim lsCriterio As String
            Dim fila As DataRow

            Dim lcTipo As String
            Dim lcClasi As String
            Dim lcDuracion As Integer
            Dim mDe40P, mDe60P, mIMSS, mNOIMSS As Double

            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS
            lTRABAJADOR = mTRABAJADOR

            If lCONCEPTOS("46A").Capturado = True Then
                lCONCEPTOS("46A").Total = lCONCEPTOS("46A").Cap1
            Else
                lsCriterio = "(CLAVE_TRABAJADOR = '" & lTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                lcIncap = gdtINCAPACIDADESANTI.Select(lsCriterio)

                If lcIncap.Length > 0 Then
                    fila = lcIncap(0)
                    lcDuracion = fila("duracion")
                    lcTipo = fila("tipo")
                    lcClasi = fila("clasificacion")
                    mDe40P = 0
                    mDe60P = 0
                    mIMSS = 0
                    mNOIMSS = 0
                    ' EG incapacities whose classification starts with "2" and lasting more than
                    ' three days lose their first three days. For example, 10 days become 7.
                    If lcTipo.Trim = "EG" AndAlso Mid(lcClasi, 1, 1) = "2" AndAlso lcDuracion > 3 Then
                        lcDuracion = lcDuracion - 3
                    End If

                    ' The factor type must equal one of the listed codes exactly.
                    ' The listed factor types pay EG on the daily wage, split 40/60.
                    If Array.IndexOf(Split("CB,CC,CD,CE,SA", ","), lTRABAJADOR.TipoFactor.Trim) >= 0 Then 'EXCEPCIONES POR TIPO DE RIESGO
                        ' For these factor types, EG pays the daily wage times days, split 40%
                        ' into 46A and 60% into 46B. For example, 300 a day for 7 days gives 840
                        ' and 1260.
                        If lcTipo.Trim = "EG" Then 'ENFERMEDAD GENERAL
                            mDe40P = lTRABAJADOR.SueldoDiario * lcDuracion * 0.4
                            mDe60P = lTRABAJADOR.SueldoDiario * lcDuracion * 0.6
                            mIMSS = 0
                            mNOIMSS = 0
                        Else
                            ' AT or RT go wholly to 46C, and POS, ENL, PRE or MAT go wholly to
                            ' 46D, both on the integrated daily wage. A type matching none of the
                            ' listed codes leaves all four amounts at zero.
                            If lcTipo.Trim = "AT" Or lcTipo.Trim = "RT" Then
                                mDe40P = 0
                                mDe60P = 0
                                mIMSS = lTRABAJADOR.SueldoIntegrado * lcDuracion
                                mNOIMSS = 0
                            End If
                            If lcTipo.Trim = "POS" Or lcTipo.Trim = "ENL" Or lcTipo.Trim = "PRE" Or lcTipo.Trim = "MAT" Then
                                mDe40P = 0
                                mDe60P = 0
                                mIMSS = 0
                                mNOIMSS = lTRABAJADOR.SueldoIntegrado * lcDuracion
                            End If
                        End If
                    Else
                        ' For other factor types, EG pays only 60% of the integrated wage into
                        ' 46B, and 46A stays zero.
                        If lcTipo.Trim = "EG" Then 'ENFERMEDAD GENERAL
                            mDe40P = 0
                            mDe60P = lTRABAJADOR.SueldoIntegrado * lcDuracion * 0.6
                            mIMSS = 0
                            mNOIMSS = 0
                        Else
                            If lcTipo.Trim = "AT" Or lcTipo.Trim = "RT" Then
                                mDe40P = 0
                                mDe60P = 0
                                mIMSS = lTRABAJADOR.SueldoIntegrado * lcDuracion
                                mNOIMSS = 0
                            End If
                            If lcTipo.Trim = "POS" Or lcTipo.Trim = "ENL" Or lcTipo.Trim = "PRE" Or lcTipo.Trim = "MAT" Then
                                mDe40P = 0
                                mDe60P = 0
                                mIMSS = 0
                                mNOIMSS = lTRABAJADOR.SueldoIntegrado * lcDuracion
                            End If
                        End If
                    End If
                End If

                ' All four concepts are overwritten here. When no row exists for the worker, they
                ' become zero because the Double locals start at 0.
                lCONCEPTOS("46A").Total = mDe40P
                lCONCEPTOS("46B").Total = mDe60P
                lCONCEPTOS("46C").Total = mIMSS
                lCONCEPTOS("46D").Total = mNOIMSS
            End If

            ' 46A is wholly exempt and is added into EX46. EX46 is added to by each of p_46A
            ' through p_46E, so running one of them twice counts its amount twice.
            lCONCEPTOS("46A").Exento = lCONCEPTOS("46A").Total
            lCONCEPTOS("46A").Gravado = 0
            lCONCEPTOS("EX46").Total += lCONCEPTOS("46A").Exento

        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 replaces the 60% amount that p_46A placed in 46B; otherwise that amount is
    ''' kept. So this must run after p_46A. The whole Total is exempt and is added to EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("46B").Capturado = True Then
                lCONCEPTOS("46B").Total = lCONCEPTOS("46B").Cap1
            End If
            lCONCEPTOS("46B").Exento = lCONCEPTOS("46B").Total
            lCONCEPTOS("46B").Gravado = 0
            lCONCEPTOS("EX46").Total += lCONCEPTOS("46B").Exento

        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same scheme for 46C. Unless captured, it keeps the total p_46A set from the integrated wage,
    ''' and the whole amount is exempt and added to EX46.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("46C").Capturado = True Then
                lCONCEPTOS("46C").Total = lCONCEPTOS("46C").Cap1
            End If

            lCONCEPTOS("46C").Exento = lCONCEPTOS("46C").Total
            lCONCEPTOS("46C").Gravado = 0
            lCONCEPTOS("EX46").Total += lCONCEPTOS("46C").Exento
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme for 46D. Unless captured, the total p_46A wrote for POS, ENL, PRE or MAT stays,
    ''' and all of it is exempt and added to EX46.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("46D").Capturado = True Then
                lCONCEPTOS("46D").Total = lCONCEPTOS("46D").Cap1
            End If

            lCONCEPTOS("46D").Exento = lCONCEPTOS("46D").Total
            lCONCEPTOS("46D").Gravado = 0
            lCONCEPTOS("EX46").Total += lCONCEPTOS("46D").Exento

        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme for 46E. Unless captured, its Total is used as it already stands, then made
    ''' wholly exempt and added to EX46.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("46E").Capturado = True Then
                lCONCEPTOS("46E").Total = lCONCEPTOS("46E").Cap1
            End If

            lCONCEPTOS("46E").Exento = lCONCEPTOS("46E").Total
            lCONCEPTOS("46E").Gravado = 0
            lCONCEPTOS("EX46").Total += lCONCEPTOS("46E").Exento
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 becomes Total. The whole Total is added to PGR1 and is fully taxable, since
    ''' Exento is zero and Gravado equals Total.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("47").Capturado = True Then
                lCONCEPTOS("47").Total = lCONCEPTOS("47").Cap1
            End If

            lCONCEPTOS("PGR1").Total += lCONCEPTOS("47").Total

            lCONCEPTOS("47").Exento = 0
            lCONCEPTOS("47").Gravado = lCONCEPTOS("47").Total - lCONCEPTOS("47").Exento
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same as p_47 for concept 48. The whole amount goes into PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("48").Capturado = True Then
                lCONCEPTOS("48").Total = lCONCEPTOS("48").Cap1
            End If

            lCONCEPTOS("PGR1").Total += lCONCEPTOS("48").Total

            lCONCEPTOS("48").Exento = 0
            lCONCEPTOS("48").Gravado = lCONCEPTOS("48").Total - lCONCEPTOS("48").Exento
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same as p_47 for concept 49Y. An uncaptured concept keeps its existing Total, which is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("49Y").Capturado = True Then
                lCONCEPTOS("49Y").Total = lCONCEPTOS("49Y").Cap1
            End If

            lCONCEPTOS("PGR1").Total += lCONCEPTOS("49Y").Total

            lCONCEPTOS("49Y").Exento = 0
            lCONCEPTOS("49Y").Gravado = lCONCEPTOS("49Y").Total - lCONCEPTOS("49Y").Exento
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_47 for concept 49Z. The amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("49Z").Capturado = True Then
                lCONCEPTOS("49Z").Total = lCONCEPTOS("49Z").Cap1
            End If

            lCONCEPTOS("PGR1").Total += lCONCEPTOS("49Z").Total

            lCONCEPTOS("49Z").Exento = 0
            lCONCEPTOS("49Z").Gravado = lCONCEPTOS("49Z").Total - lCONCEPTOS("49Z").Exento
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado. When all are zero,
    ''' Total keeps its prior value. That Total is added to PGR1 and is wholly taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
         Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

         '///////////////////////////////////////////////////////////////
         lCONCEPTOS = mCONCEPTOS

         If lCONCEPTOS("50").Cap1 <> 0 Then
             lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap1
         ElseIf lCONCEPTOS("50").Cap2 <> 0 Then
             lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap2
         ElseIf lCONCEPTOS("50").Cap3 <> 0 Then
             lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap3
         End If

         lCONCEPTOS("PGR1").Total += lCONCEPTOS("50").Total

         lCONCEPTOS("50").Exento = 0
         lCONCEPTOS("50").Gravado = lCONCEPTOS("50").Total - lCONCEPTOS("50").Exento
      Catch ex As Exception
         MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
      End Try
   End Function
   ''' <summary>
   ''' Same as p_47 for concept 50B. A captured Cap1 becomes Total, which is added to PGR1 and is
   ''' fully taxable.
   ''' </summary>
   Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS


            '///////////////////////////////////////////////////////////////
            lCONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("50B").Capturado = True Then
                lCONCEPTOS("50B").Total = lCONCEPTOS("50B").Cap1
            End If

            lCONCEPTOS("PGR1").Total += lCONCEPTOS("50B").Total

            lCONCEPTOS("50B").Exento = 0
            lCONCEPTOS("50B").Gravado = lCONCEPTOS("50B").Total - lCONCEPTOS("50B").Exento
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try
    End Function

End Class
