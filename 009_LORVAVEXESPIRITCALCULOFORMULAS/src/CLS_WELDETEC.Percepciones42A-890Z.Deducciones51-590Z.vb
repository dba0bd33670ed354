' Calculates payroll concept amounts for one worker and period. Each method reads entries from the
' concept collection by code, sets Total, Exento and Gravado, and often writes derived amounts
' into companion entries (EX42A, EX44, 49, EX49, PSGR, PGR1, IMP1, CRED, 51, 51A, 51B, 890Z) that
' other methods read later. Manual captures (Capturado, Cap1 to Cap3) usually replace the computed
' amount, and monthly accumulations (AcumuladoMensual) and balances from mSALDOS supply prior
' values. Call order matters: p_44 must run before p_44A, and p_45 and p_50 must run before the
' ISPT methods that read PSGR and PGR1. No function returns a value, and each one catches its own
' exceptions and shows a message box, so the remaining steps of a failing method are skipped.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_WELDETEC
        Implements I_FORMULARIO

        ''' <summary>
        ''' With a capture, Cap1 replaces Total; otherwise the Total already in the collection is
        ''' kept. The whole amount is treated as exempt, and EX42A is overwritten with it rather
        ''' than added to.
        ''' </summary>
        Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                Dim CptoS As CLS_CONCEPTO

                CptoS = mCONCEPTOS.Item("42A")
                If CptoS.Capturado = True Then
                    CptoS.Total = CptoS.Cap1
                End If
                CptoS.Exento = CptoS.Total
                CptoS.Gravado = 0
                mCONCEPTOS.Item("EX42A").Total = CptoS.Exento 'incluye los dos conceptos interes fondo y suplemen

            Catch ex As Exception
                MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A capture picks the first nonzero of Cap1, Cap2 and Cap3, so Cap1 = 0 and Cap2 = 150
        ''' gives Total 150. If all three are zero, Total becomes 0. Exento and Gravado are always
        ''' reset to zero, whatever Total is, and no exempt companion entry is written.
        ''' </summary>
        Public Function p_42B_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                Dim CptoS As CLS_CONCEPTO

                CptoS = mCONCEPTOS.Item("42B")
                If CptoS.Capturado = True Then
                    If CptoS.Cap1 <> 0 Then
                        CptoS.Total = CptoS.Cap1
                    ElseIf CptoS.Cap2 <> 0 Then
                        CptoS.Total = CptoS.Cap2
                    ElseIf CptoS.Cap3 <> 0 Then
                        CptoS.Total = CptoS.Cap3
                    Else
                        CptoS.Total = 0
                    End If
                End If
                CptoS.Exento = 0
                CptoS.Gravado = 0
            Catch ex As Exception
                MessageBox.Show("p_42B_InteresesFondoAhorro : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured Cap1 takes priority. Otherwise Total comes from the balance under key 54, and
        ''' if there is no such balance the previous Total stays. Gravado is Total minus Total, so
        ''' it is zero. EX44 is assigned, not added to, which resets it for p_44A to add onto.
        ''' </summary>
        Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
            Try

                Dim CptoS As CLS_CONCEPTO

                CptoS = mCONCEPTOS.Item("44")
                If CptoS.Capturado = True Then
                    CptoS.Total = CptoS.Cap1
                Else
                    ' The Nothing check prevents reading Saldo from a missing balance entry.
                    If mSALDOS.Item("54") IsNot Nothing Then
                        CptoS.Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                CptoS.Exento = CptoS.Total
                CptoS.Gravado = CptoS.Total - CptoS.Exento
                mCONCEPTOS.Item("EX44").Total = CptoS.Exento

            Catch ex As Exception
                MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Follows the same pattern as p_44, but uses balance 54A and adds its exempt amount to
        ''' EX44. When p_44 ran first with 1000 and this concept totals 1000, EX44 ends at 2000.
        ''' Calling this method twice without p_44 in between counts the amount twice.
        ''' </summary>
        Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                Dim CptoS As CLS_CONCEPTO

                CptoS = mCONCEPTOS.Item("44A")
                If CptoS.Capturado = True Then
                    CptoS.Total = CptoS.Cap1
                Else
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        CptoS.Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                CptoS.Exento = CptoS.Total
                CptoS.Gravado = CptoS.Total - CptoS.Exento
                mCONCEPTOS.Item("EX44").Total += CptoS.Exento

            Catch ex As Exception
                MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Works out concept 45 and its exempt share. The exempt share is copied to 49 and EX49,
        ''' and the taxable remainder is added to PSGR. Two daily bases are chosen separately: the
        ''' monthly cap uses the string flag AplicaUma = "SI", and the exempt room uses the boolean
        ''' Exento_UMA. Each flag selects UMA_Diario or SalarioMinimoDf.
        ''' </summary>
        Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
            Dim XExent As Double
            Dim XLimit As Double
            Dim XExedente As Double
            Dim XTotal As Double
            Dim mDIASPERIODO As Double
            Dim mDIASMES As Double

            Try
                With mPERIODO
                    Dim PERIODO As CLS_PERIODO = mPERIODO
                    Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mAnuales
                    'Desarrollo de los calculos

                    Dim SalarioMinimo As Double = IIf(CONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mSalarioMinimo45 As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' This 30-day cap applies only to worker types other than S and C, because
                    ' those two branches replace XLimit with fixed values.
                    XLimit = SalarioMinimo * 30 'Aqui se aplica el limite 
                    XLimit = MOD_FUNCIONES.Redondea(XLimit)
                    ' Exempt room left this month is 30 times the base minus the EX49 already
                    ' accumulated, floored at zero. With a base of 100, room is 3000, so 2500
                    ' accumulated leaves 500 and 3200 accumulated leaves 0.
                    XExedente = mSalarioMinimo45 * 30
                    XExedente -= ANUALES.Item("EX49").AcumuladoMensual
                    XExedente = IIf(XExedente <= 0, 0, XExedente)
                    XExedente = MOD_FUNCIONES.Redondea(XExedente)

                    ' A captured Cap1 is used as both total and exempt amount, with no cap and no
                    ' room check.
                    If CONCEPTOS.Item("45").Capturado = True Then
                        XTotal = CONCEPTOS.Item("45").Cap1
                        XExent = XTotal 'El importe capturado sera el excedente
                    Else
                        ' Without a capture, an amount is computed only in the period that closes
                        ' the month. In any other period XTotal stays 0, so the write-back below
                        ' is skipped.
                        If mPERIODO.IsMesFin = True Then
                            ' For an A or R movement dated inside the period, days run from the
                            ' movement date to the period end, both days included. A movement on
                            ' the 20th with the period ending on the 31st gives 11 + 1 = 12.
                            If (TRABAJADOR.UltimoMovimiento = "A" Or TRABAJADOR.UltimoMovimiento = "R") And _
                                (TRABAJADOR.FechaUltimoMov >= PERIODO.FechaInicial And TRABAJADOR.FechaUltimoMov <= PERIODO.FechaFinal) Then
                                mDIASPERIODO = DateDiff(DateInterval.DayOfYear, TRABAJADOR.FechaUltimoMov, PERIODO.FechaFinal) + 1
                            Else
                                ' Otherwise days are the current plus accumulated DVIG and DVAC,
                                ' plus only the current DPEND and DPXP.
                                mDIASPERIODO = (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + _
                                                ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual +
                                                CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DPXP").Total)
                            End If
                            ' Current and accumulated DINCAP are subtracted only when days are
                            ' positive. The next line floors the result at zero.
                            mDIASPERIODO -= IIf(mDIASPERIODO > 0, (CONCEPTOS.Item("DINCAP").Total + ANUALES.Item("DINCAP").AcumuladoMensual), 0)
                            mDIASPERIODO = IIf(mDIASPERIODO < 0, 0, mDIASPERIODO)

                            ' The type is read from the first letter of the trimmed
                            ' TipoTrabajador. For S, the monthly amount ValesDespensaSc is
                            ' prorated by the calendar days of the FechaInicial month. With 1200,
                            ' 30 days and 12 days worked, that is 480 + 1 = 481 before rounding.
                            If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then

                                XLimit = 501 'SALARIO MINIMO GENERAL MENSUAL D.F
                                XTotal = gPARAMS02.ValesDespensaSc
                                mDIASMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                XTotal = (XTotal / mDIASMES * (mDIASPERIODO)) + 1 'REDONDEO  +1

                            ElseIf Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                                XLimit = 701.00 'CINCUENTA Y SIETE VECES EL SALARIO MINIMO GENERAL MENSUAL D.F
                                mDIASMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                                If TRABAJADOR.UltimoMovimiento = "A" Or TRABAJADOR.UltimoMovimiento = "R" Then
                                    XTotal = (TRABAJADOR.SueldoDiario() * mDIASPERIODO * gPARAMS02.ValesDespensaCp) + 1 'REDONDEO  +1
                                Else
                                    XTotal = (TRABAJADOR.SueldoDiario() * mDIASPERIODO * gPARAMS02.ValesDespensaCp) + 1 'REDONDEO  +1
                                End If
                            End If
                            ' The total is rounded first and then capped at XLimit, so the cap
                            ' applies to the rounded figure.
                            XTotal = MOD_FUNCIONES.Redondea(XTotal)
                            If XTotal > XLimit Then
                                XTotal = XLimit
                            End If

                            ' The exempt part is the lower of the total and the remaining room. A
                            ' total of 700 against room of 500 gives 500 exempt, which leaves 200
                            ' taxable.
                            If XTotal > XExedente Then
                                XExent = XExedente
                            Else
                                XExent = XTotal 'El importe capturado sera el excedente
                            End If
                        End If

                    End If
                    ' Results are written only for a positive total. 45, 49 and EX49 are
                    ' overwritten.
                    If XTotal > 0 Then

                        CONCEPTOS.Item("45").Total = XTotal
                        CONCEPTOS.Item("45").Exento = XExent
                        CONCEPTOS.Item("49").Total = XExent
                        CONCEPTOS.Item("49").Exento = XExent
                        CONCEPTOS.Item("EX49").Total = XExent
                        ' PSGR is incremented, not assigned, so in the example it grows by 200,
                        ' and each extra run adds the taxable part again.
                        CONCEPTOS.Item("PSGR").Total += (CONCEPTOS.Item("45").Total - CONCEPTOS.Item("45").Exento)
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Does nothing when Subsidio_Incap is 0. Cap1 is multiplied by 40% of SueldoDiario, Cap2
        ''' by the full SueldoDiario, and Cap3 is used as the amount itself. With a salary of 300
        ''' and Cap1 = 5, Total is 600. Only values 1 and 2 set the split. Any other nonzero value
        ''' leaves Exento and Gravado as they were.
        ''' </summary>
        Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mPERIODO
                    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If CONCEPTOS.Item("46").Cap1 <> 0 Then
                            CONCEPTOS.Item("46").Total = TRABAJADOR.SueldoDiario() * 0.4 * CONCEPTOS.Item("46").Cap1
                        ElseIf CONCEPTOS.Item("46").Cap2 <> 0 Then
                            CONCEPTOS.Item("46").Total = TRABAJADOR.SueldoDiario() * CONCEPTOS.Item("46").Cap2
                        ElseIf CONCEPTOS.Item("46").Cap3 <> 0 Then
                            CONCEPTOS.Item("46").Total = CONCEPTOS.Item("46").Cap3
                        End If
                        If gPARAMS02.Subsidio_Incap = 1 Then 'Subsidio Incapacidad no exento
                            CONCEPTOS.Item("46").Exento = 0
                            CONCEPTOS.Item("46").Gravado = CONCEPTOS.Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then 'Subsidio Incapacidad Exento
                            CONCEPTOS.Item("46").Exento = CONCEPTOS.Item("46").Total
                            CONCEPTOS.Item("46").Gravado = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Copies Cap1 into Total only when captured, and sets no exempt or taxable split.
        ''' d_51_ISPTSINSUBS_ reads this Total, so this method must run first for a capture to count
        ''' there.
        ''' </summary>
        Public Function p_48_VIATICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mPERIODO
                    Dim CptoS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                    If CptoS.Item("48").Capturado = True Then
                        CptoS.Item("48").Total = CptoS.Item("48").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("p_48_VIATICOS_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The first nonzero capture among Cap1 to Cap3 sets Total; with none, the existing Total
        ''' is kept. The amount is added to PGR1 and is fully taxable, so this must run before the
        ''' ISPT methods that read PGR1.
        ''' </summary>
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mPERIODO
                    Dim CptoS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    If CptoS.Item("50").Cap1 <> 0 Then
                        CptoS.Item("50").Total = CptoS.Item("50").Cap1
                    ElseIf CptoS.Item("50").Cap2 <> 0 Then
                        CptoS.Item("50").Total = CptoS.Item("50").Cap2
                    ElseIf CptoS.Item("50").Cap3 <> 0 Then
                        CptoS.Item("50").Total = CptoS.Item("50").Cap3
                    End If
                    ' PGR1 is incremented, so repeated runs in one calculation add the adjustment
                    ' more than once.
                    CptoS.Item("PGR1").Total += CptoS.Item("50").Total
                    CptoS.Item("50").Exento = 0
                    CptoS.Item("50").Gravado = CptoS.Item("50").Total - CptoS.Item("50").Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured Cap1 replaces Total. d_51_ISPT_ can also write 890Z, so whichever of the two
        ''' runs last sets the value.
        ''' </summary>
        Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mPERIODO
                    Dim CptoS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                    If CptoS.Item("890Z").Capturado = True Then
                        CptoS.Item("890Z").Total = CptoS.Item("890Z").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured Cap1 replaces Total; without a capture the existing Total is left untouched.
        ''' </summary>
        Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                With mPERIODO
                    Dim CptoS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                    If CptoS.Item("590Z").Capturado = True Then
                        CptoS.Item("590Z").Total = CptoS.Item("590Z").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' For each of 31, 31C, 04A and 28 whose Reglamento is 86, estimates the tax for that
        ''' payment. The base is turned into a monthly equivalent (base / 365 × 30.4), and tax is
        ''' computed on the monthly salary with and without it. The difference divided by the
        ''' monthly equivalent gives a rate, which is applied to the full base. With base 3650 the
        ''' equivalent is 304, and a tax difference of 30.4 gives rate 0.1 and tax 365.
        ''' </summary>
        Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            'REGLAMENTO INGRESOS ASIMILADOS
            Dim mISPTTOTAL31 As Double 'ptu
            Dim mISPTTOTAL31C As Double 'ptu
            Dim mISPTTOTAL4A As Double 'Bonos y premios 
            Dim mISPTTOTAL28 As Double 'Bonos y premios 
            Dim mISPTBASE As Double
            Dim mSUELDOORIGEN As Double
            Dim mSUELDOPTU As Double
            Dim mSUELDOTOTAL As Double
            Dim mISPTDIFERENCIA As Double
            Dim mISPTFACTOR As Double
            Dim mISPTPTU As Double
            Dim CptoS As CLS_COLLECTION_CONCEPTOS
            Dim mImpuestosSE As New CLS_IMPUESTOS 'SIN SUBS al EMP
            Dim mImpuestosPTU As New CLS_IMPUESTOS
            Dim mImpuestosPTU1 As New CLS_IMPUESTOS
            Dim mDIASDELMES As Integer
            Try

                CptoS = mCONCEPTOS
                ' Monthly salary is SueldoDiario times the calendar days of the FechaInicial
                ' month, so 200 over 31 days gives 6200.
                mDIASDELMES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mSUELDOORIGEN = (mTRABAJADOR.SueldoDiario() * mDIASDELMES)
                ' The tax on salary alone is computed once and used as the baseline for all four
                ' concepts.
                mImpuestosSE.CalculoReglamento113SinSubsEmp_(mSUELDOORIGEN)
                mISPTTOTAL31 = 0
                mISPTTOTAL31C = 0
                mISPTTOTAL4A = 0

                'PTU 31
                If CptoS.Item("31").Reglamento = 86 Then
                    ' Only concept 31 has its exempt EX31 amount removed from the base; the other
                    ' three use their full Total. Only this branch skips work when the base is
                    ' zero.
                    mISPTBASE = CptoS.Item("31").Total - CptoS.Item("EX31").Total 'Base inicial 15 dias
                    If mISPTBASE <> 0 Then
                        mSUELDOPTU = (mISPTBASE / 365) * 30.4 'DIAS DEL MES
                        mSUELDOTOTAL = mSUELDOORIGEN + mSUELDOPTU
                        ' The same mImpuestosPTU instance is reused for every concept, with a new
                        ' total passed in each time.
                        mImpuestosPTU.CalculoReglamento113SinSubsEmp_(mSUELDOTOTAL)
                        mISPTDIFERENCIA = mImpuestosPTU.ISPT - mImpuestosSE.ISPT 'Impuesto real del PTU ?
                        ' This check avoids dividing by a zero monthly equivalent.
                        If mSUELDOPTU <> 0 Then
                            mISPTFACTOR = mISPTDIFERENCIA / mSUELDOPTU 'Factor ISPT * X
                            mISPTPTU = mISPTBASE * mISPTFACTOR
                            mISPTTOTAL31 = mISPTPTU
                        Else
                            mISPTTOTAL31 = 0
                        End If
                    End If
                Else
                    mISPTTOTAL31 = 0
                End If

                'PTU 31C
                If CptoS.Item("31C").Reglamento = 86 Then
                    mISPTBASE = CptoS.Item("31C").Total 'Base inicial 15 dias
                    mSUELDOPTU = (mISPTBASE / 365) * 30.4 'DIAS DEL MES
                    mSUELDOTOTAL = mSUELDOORIGEN + mSUELDOPTU
                    mImpuestosPTU.CalculoReglamento113SinSubsEmp_(mSUELDOTOTAL)
                    mISPTDIFERENCIA = mImpuestosPTU.ISPT - mImpuestosSE.ISPT 'Impuesto real del PTU ?
                    If mSUELDOPTU <> 0 Then
                        mISPTFACTOR = mISPTDIFERENCIA / mSUELDOPTU 'Factor ISPT * X
                        mISPTPTU = mISPTBASE * mISPTFACTOR
                        mISPTTOTAL31C = mISPTPTU
                    Else
                        mISPTTOTAL31C = 0
                    End If
                Else
                    mISPTTOTAL31C = 0
                End If
                'BONOS 4A
                If CptoS.Item("04A").Reglamento = 86 Then
                    mISPTBASE = CptoS.Item("04A").Total
                    mSUELDOPTU = (mISPTBASE / 365) * 30.4 'DIAS DEL MES
                    mSUELDOTOTAL = mSUELDOORIGEN + mSUELDOPTU
                    mImpuestosPTU.CalculoReglamento113SinSubsEmp_(mSUELDOTOTAL)
                    mISPTDIFERENCIA = mImpuestosPTU.ISPT - mImpuestosSE.ISPT 'Impuesto real del sueldo 
                    If mSUELDOPTU <> 0 Then
                        mISPTFACTOR = mISPTDIFERENCIA / mSUELDOPTU 'Factor ISPT * X
                        mISPTPTU = mISPTBASE * mISPTFACTOR
                        mISPTTOTAL4A = mISPTPTU
                    Else
                        mISPTTOTAL4A = 0
                    End If
                Else
                    mISPTTOTAL4A = 0
                End If
                'BONOS 28
                If CptoS.Item("28").Reglamento = 86 Then
                    mISPTBASE = CptoS.Item("28").Total
                    mSUELDOPTU = (mISPTBASE / 365) * 30.4 'DIAS DEL MES
                    mSUELDOTOTAL = mSUELDOORIGEN + mSUELDOPTU
                    mImpuestosPTU.CalculoReglamento113SinSubsEmp_(mSUELDOTOTAL)
                    mISPTDIFERENCIA = mImpuestosPTU.ISPT - mImpuestosSE.ISPT 'Impuesto real del sueldo 
                    If mSUELDOPTU <> 0 Then
                        mISPTFACTOR = mISPTDIFERENCIA / mSUELDOPTU 'Factor ISPT * X
                        mISPTPTU = mISPTBASE * mISPTFACTOR
                        mISPTTOTAL28 = mISPTPTU
                    Else
                        mISPTTOTAL28 = 0
                    End If
                Else
                    mISPTTOTAL28 = 0
                End If

                ' 51B is overwritten with the sum, and any concept not under Reglamento 86
                ' contributes zero.
                CptoS.Item("51B").Total = mISPTTOTAL31 + mISPTTOTAL4A + mISPTTOTAL31C + mISPTTOTAL28

            Catch ex As Exception
                MessageBox.Show("CLS_WELDETEC.d__REGLAMENTO_86_ : " & ex.Message)
            End Try
        End Function
        '11.01.2019
        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
            End Try
        End Function ' esta funcion s descontinua
        ''' <summary>
        ''' Computes monthly tax (IMP1), credit (CRED) and the resulting net withholding (51) or
        ''' negative balance (51A). Income is PGR1 plus PSGR. The tax uses LimiteInferior, CuotaFija
        ''' and the Excedente percentage from table 113, and the credit is the CuotaFija of table
        ''' 115. At month start the result is prorated to days paid; later in the month, amounts
        ''' already accumulated are subtracted.
        ''' </summary>
        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Dim mENTRADA As Double
            Dim XEXEDENTE As Double
            Dim XTOTAL As Double
            Dim mISPTtotal As Double
            Dim mFactorSE As Double
            Dim mSECreditoTot As Double 'Subsidio salario
            Dim mISPTPagos As Double
            Dim TRABAJADOR As CLS_TRABAJADORc
            Try

                TRABAJADOR = mTRABAJADOR
                With mPERIODO
                    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                    Dim PERIODO As CLS_PERIODO = mPERIODO
                    Dim mDIASPAGADOS As Double

                    ' Days paid this period come from the four day concepts of the current period
                    ' only.
                    mDIASPAGADOS = CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DPXP").Total
                    Dim mDIASPAGADOSA As Double = ANUALES.Item("DVIG").AcumuladoMensual
                    Dim mDIASPAGADOASPEND34 As Double = ANUALES.Item("DPEND").AcumuladoMensual
                    Dim mDIASPAGADOASVAC As Double = ANUALES.Item("DVAC").AcumuladoMensual
                    Dim mDIASPAGADOASPEND33 As Double = ANUALES.Item("DPXP").AcumuladoMensual

                    mENTRADA = CONCEPTOS.Item("PGR1").Total + CONCEPTOS.Item("PSGR").Total
                    If PERIODO.IsMesInicio = True Then
                        If mDIASPAGADOS > 0 Then
                            ' At month start the period's income is scaled to a month. 3000 over
                            ' 15 days is 200 × 30.4166 = 6083.32.
                            mISPTPagos = (mENTRADA / mDIASPAGADOS) * 30.4166 'DIAS DEL MES
                        Else
                            mISPTPagos = 0
                        End If
                    Else
                        ' In later periods income is cumulative for the month, so the tariff is
                        ' applied to the whole month and earlier withholding is subtracted further
                        ' down.
                        mISPTPagos = (CONCEPTOS.Item("PGR1").Total + ANUALES.Item("PGR1").AcumuladoMensual) + (CONCEPTOS.Item("PSGR").Total + ANUALES.Item("PSGR").AcumuladoMensual)
                    End If

                    'Por si se usa alguna Captura de ISPT
                    If CONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                        mISPTPagos = If(mDIASPAGADOS > 0, CONCEPTOS.Item("PGR1").Total / mDIASPAGADOS * 30.4166, 0) 'DIAS DEL MES
                    ElseIf CONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap2
                        mISPTPagos = If(mDIASPAGADOS > 0, CONCEPTOS.Item("PGR1").Total / mDIASPAGADOS * 30.4166, 0) 'DIAS DEL MES
                    ElseIf CONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap3
                        mISPTPagos = If(mDIASPAGADOS > 0, CONCEPTOS.Item("PGR1").Total / mDIASPAGADOS * 30.4166, 0) 'DIAS DEL MES
                    End If
                    Dim MTARIFA As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mISPTPagos)

                    Dim mTarifa114S As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mISPTPagos)
                    Dim mTarifa114C As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mISPTPagos)
                    Dim mISPTPagosB As Double = MTARIFA.LimiteInferior  'LIMIT INFERIOR
                    Dim mISPTPagosC As Double = MTARIFA.CuotaFija 'CUOTA FIJA
                    Dim mISPTPagosD As Double = MTARIFA.Excedente / 100 'PORCENTAJE EXCEDENTE

                    ' With income 6083.32, limit 5000, fixed fee 300 and rate 10%, the excess tax
                    ' is 108.33 and the total is 408.33.
                    XEXEDENTE = (mISPTPagos - mISPTPagosB) * mISPTPagosD 'EXCEDENTE
                    XTOTAL = (XEXEDENTE + mISPTPagosC)
                    ' At month start 408.33 is brought back to 15 paid days as 408.33 / 30.4166 ×
                    ' 15 ≈ 201.37. Otherwise the month's tax minus the accumulated IMP1 is
                    ' charged.
                    CONCEPTOS.Item("IMP1").Total = If(PERIODO.IsMesInicio = True, ((XEXEDENTE + mISPTPagosC) / 30.4166 * mDIASPAGADOS), XTOTAL - ANUALES.Item("IMP1").AcumuladoMensual)

                    mSECreditoTot = mTarifa114C.CuotaFija

                    ' The credit follows the same proration or subtraction. Captures then replace
                    ' it, taking the first nonzero of Cap1 to Cap3.
                    CONCEPTOS.Item("CRED").Total = If(PERIODO.IsMesInicio = True, ((mTarifa114C.CuotaFija) / 30.4166 * mDIASPAGADOS), mSECreditoTot - ANUALES.Item("CRED").AcumuladoMensual)

                    If CONCEPTOS.Item("CRED").Cap1 <> 0 Then
                        CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                    ElseIf CONCEPTOS.Item("CRED").Cap2 <> 0 Then
                        CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap2
                    ElseIf CONCEPTOS.Item("CRED").Cap3 <> 0 Then
                        CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap3
                    End If

                    ' A positive net goes to 51 and a negative one to 51A, except in the month-end
                    ' refund case below.
                    mISPTtotal = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total
                    mFactorSE = 0
                    ' At month end, with 51 already withheld this month and a negative net, the
                    ' refund goes to 890Z and 51 and 51A are left untouched. Tax 400 minus credit
                    ' 300 is 100, and with 250 accumulated that becomes -150, so 890Z is 150. When
                    ' tax does not exceed the credit, the whole accumulated 51 is returned. Both
                    ' paths give 0 unless Aplica_Dev_ISR is set.
                    If PERIODO.IsMesFin And ANUALES.Item("51").AcumuladoMensual > 0 And mISPTtotal < 0 Then
                        mFactorSE = XTOTAL - mSECreditoTot
                        If mFactorSE > 0 Then
                            mFactorSE -= ANUALES.Item("51").AcumuladoMensual
                            CONCEPTOS.Item("890Z").Total = IIf(mFactorSE < 0, mFactorSE * -1, mFactorSE)
                            CONCEPTOS.Item("890Z").Total = IIf(TRABAJADOR.Aplica_Dev_ISR = True, CONCEPTOS.Item("890Z").Total, 0)
                        Else
                            CONCEPTOS.Item("890Z").Total = IIf(TRABAJADOR.Aplica_Dev_ISR = True, ANUALES.Item("51").AcumuladoMensual, 0)
                        End If
                    Else
                        ' A net of exactly zero goes to the Else branch, which sets both 51 and
                        ' 51A to 0.
                        If mISPTtotal > 0 Then
                            CONCEPTOS.Item("51").Total = mISPTtotal
                            CONCEPTOS.Item("51A").Total = 0 ' 04-02-2018
                        Else
                            CONCEPTOS.Item("51").Total = 0
                            CONCEPTOS.Item("51A").Total = mISPTtotal ' 04-02-2018
                        End If
                    End If

                    '12-03-2018 02-05
                    If CONCEPTOS.Item("51").Capturado = True Then
                        If CONCEPTOS.Item("51").Cap1 <> 0 Then
                            CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                        ElseIf CONCEPTOS.Item("51").Cap2 <> 0 Then
                            CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap2
                        ElseIf CONCEPTOS.Item("51").Cap3 <> 0 Then
                            CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap3
                        ElseIf CONCEPTOS.Item("51").Cap1 = 0 Then
                            CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                        End If
                    End If
                    '09-08-2018
                    If CONCEPTOS.Item("51A").Capturado = True Then
                        If CONCEPTOS.Item("51A").Cap1 <> 0 Then
                            CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                        ElseIf CONCEPTOS.Item("51A").Cap2 <> 0 Then
                            CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap2
                        ElseIf CONCEPTOS.Item("51A").Cap3 <> 0 Then
                            CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap3
                        ElseIf CONCEPTOS.Item("51A").Cap1 = 0 Then
                            CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Projects the current PGR1 over the periods remaining in the month to find this period's
        ''' share of tax and credit. Remaining periods include the current one, so SecuenciasMes 4
        ''' with SecuenciaActual 2 gives 3, and anything at or below zero is forced to 1. The
        ''' monthly tax and credit, less what has already been accumulated, are divided by that
        ''' count.
        ''' </summary>
        Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) ' 11-01-2019
            Dim mENTRADA As Double
            Dim XLIMIT As Double
            Dim XFIJO As Double
            Dim XPORCENTAJE As Double
            Dim XEXEDENTE As Double
            Dim XTOTAL As Double
            Dim mISPTtotal As Double
            Dim mTarifa112 As CLS_TABLAS_IMPUESTOS
            Dim mTarifa115 As CLS_TABLAS_IMPUESTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Try
                TRABAJADOR = mTRABAJADOR
                With mPERIODO

                    Dim mSECreditoTot As Double 'Subsidio salario

                    Dim PERIODO As CLS_PERIODO = mPERIODO
                    Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                    Dim mDIASDELMES As Integer
                    mDIASDELMES = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                    If mDIASDELMES <= 0 Then
                        mDIASDELMES = 1
                    End If

                    ' A captured PGR1 is taken as the whole monthly income, with no projection and
                    ' no accumulation added.
                    If CONCEPTOS.Item("PGR1").Capturado = True Then
                        CONCEPTOS.Item("PGR1").Total = CONCEPTOS.Item("PGR1").Cap1
                        mENTRADA = CONCEPTOS.Item("PGR1").Total
                    Else
                        ' With PGR1 2000, 3 periods remaining and 2000 accumulated, projected
                        ' income is 8000.
                        mENTRADA = (CONCEPTOS.Item("PGR1").Total * mDIASDELMES) + ANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' When PGR1 is zero or negative, no tariff is looked up and IMP1, CRED and
                    ' SUBS are set to zero.
                    If CONCEPTOS.Item("PGR1").Total > 0 Then
                        mTarifa112 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mENTRADA)
                        Dim mTarifa114S As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mENTRADA)
                        mTarifa115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mENTRADA)
                        If CONCEPTOS.Item("IMP1").Capturado = True Then
                            CONCEPTOS.Item("IMP1").Total = CONCEPTOS.Item("IMP1").Cap1
                        Else
                            XLIMIT = mTarifa112.LimiteInferior  'LIMIT INFERIOR
                            XFIJO = mTarifa112.CuotaFija 'CUOTA FIJA
                            XPORCENTAJE = mTarifa112.Excedente / 100 'PORCENTAJE EXCEDENTE
                            XEXEDENTE = (mENTRADA - XLIMIT) * XPORCENTAJE 'EXCEDENTE
                            ' Tax already accumulated this month is subtracted before the split,
                            ' so a monthly tax of 800 with 200 accumulated leaves 600.
                            XTOTAL = (XEXEDENTE + XFIJO) - ANUALES.Item("IMP1").AcumuladoMensual

                            CONCEPTOS.Item("IMP1").Total = XTOTAL
                        End If

                        If CONCEPTOS.Item("CRED").Capturado = True Then
                            CONCEPTOS.Item("CRED").Total = CONCEPTOS.Item("CRED").Cap1
                        Else
                            mSECreditoTot = mTarifa115.CuotaFija

                            CONCEPTOS.Item("CRED").Total = (mSECreditoTot) - ANUALES.Item("CRED").AcumuladoMensual

                        End If

                        ' Splitting by remaining periods turns 600 into 200 for this period.
                        ' Captured IMP1 or CRED values are divided as well.
                        CONCEPTOS.Item("IMP1").Total = (CONCEPTOS.Item("IMP1").Total / mDIASDELMES) 'PERIODOS ORDINARIOS
                        CONCEPTOS.Item("CRED").Total = (CONCEPTOS.Item("CRED").Total / mDIASDELMES) 'PERIODOS ORDINARIOS
                    Else
                        CONCEPTOS.Item("IMP1").Total = 0
                        CONCEPTOS.Item("CRED").Total = 0
                        CONCEPTOS.Item("SUBS").Total = 0
                    End If

                    mISPTtotal = CONCEPTOS.Item("IMP1").Total - CONCEPTOS.Item("CRED").Total
                    ' A net of exactly zero leaves 51 and 51A at whatever values they already
                    ' held.
                    If mISPTtotal > 0 Then
                        CONCEPTOS.Item("51").Total = mISPTtotal
                        CONCEPTOS.Item("51A").Total = 0 ' 04-02-2018
                    ElseIf mISPTtotal < 0 Then
                        CONCEPTOS.Item("51").Total = 0
                        CONCEPTOS.Item("51A").Total = mISPTtotal ' 04-02-2018
                    End If

                    ' A 51 capture sets 51 and clears 51A. The 51A check runs afterwards, so when
                    ' both are captured 51A wins and 51 is zeroed.
                    If CONCEPTOS.Item("51").Capturado = True Then
                        CONCEPTOS.Item("51").Total = CONCEPTOS.Item("51").Cap1
                        CONCEPTOS.Item("51A").Total = 0
                    End If
                    If CONCEPTOS.Item("51A").Capturado = True Then
                        CONCEPTOS.Item("51A").Total = CONCEPTOS.Item("51A").Cap1
                        CONCEPTOS.Item("51").Total = 0
                    End If

                End With


            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Passes every argument, including Operacion, to
        ''' MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, which does all of the work.
        ''' </summary>
        Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
            Try
                MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Taxes concept 48's Total on its own with table 113. There is no credit, no accumulation
        ''' and no proration. With income 10000, limit 8000, fixed fee 500 and rate 20%, the result
        ''' is 400 + 500 = 900.
        ''' </summary>
        Public Overridable Function d_51_ISPTSINSUBS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            'No proyecta
            Dim XLIMIT As Double
            Dim XFIJO As Double
            Dim XPORCENTAJE As Double
            Dim XEXEDENTE As Double
            Dim XTOTAL As Double
            Dim mINGRESO As Double
            Dim mTarifa112 As CLS_TABLAS_IMPUESTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Try
                TRABAJADOR = mTRABAJADOR
                With mPERIODO

                    Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    mINGRESO = CONCEPTOS.Item("48").Total
                    ' IMP1 and CRED are cleared first, so no earlier credit survives. The tax then
                    ' goes to IMP1 and to 51, and 51A is zeroed.
                    CONCEPTOS.Item("IMP1").Total = 0
                    CONCEPTOS.Item("CRED").Total = 0

                    mTarifa112 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mINGRESO)
                    XLIMIT = mTarifa112.LimiteInferior  'LIMIT INFERIOR
                    XFIJO = mTarifa112.CuotaFija 'CUOTA FIJA
                    XPORCENTAJE = mTarifa112.Excedente / 100 'PORCENTAJE EXCEDENTE
                    XEXEDENTE = (mINGRESO - XLIMIT) * XPORCENTAJE 'EXCEDENTE
                    XTOTAL = (XEXEDENTE + XFIJO)

                    CONCEPTOS.Item("IMP1").Total = XTOTAL

                    Dim mISPTtotal As Double = CONCEPTOS.Item("IMP1").Total

                    CONCEPTOS.Item("51").Total = mISPTtotal
                    CONCEPTOS.Item("51A").Total = 0

                End With

            Catch ex As Exception
                MessageBox.Show("d_51_ISPTSINSUBS_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End Function

    End Class

End Namespace
