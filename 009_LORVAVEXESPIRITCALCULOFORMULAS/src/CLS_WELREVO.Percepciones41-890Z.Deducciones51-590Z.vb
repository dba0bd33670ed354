' Computes a group of one worker's pay items for one period, each item being an entry of the
' concept collection keyed by its code. Every function first honours values keyed in by hand
' (Capturado flag, Cap1 to Cap3). Otherwise it derives the amount from other concepts, the global
' parameters in gPARAMS02, monthly or yearly accumulations, or fund balances. It then writes
' Total, Exento and Gravado and adds to shared running totals such as PGR1, PERC and PSGR, and to
' the exempt mirrors EX42, EX42A, EX44 and EX49. Results live only in the mutated collection, so
' callers must run the source concepts first and run each function once per calculation.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO
#Region " PERCEPCIONES "
    ''' <summary>
    ''' Attendance premium (concept 41) for one worker. Hand-keyed amounts win over the formula.
    ''' Whatever Total ends up as is added to PGR1 and PERC and is fully taxable. Departments 0801,
    ''' 0901 and 1301 and worker key 1375 are skipped entirely here, and p_45 pays them a token 1
    ''' instead.
    ''' </summary>
    Public Overridable Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                With mPERIODO
                    ' This is the innermost With, so the bare .TipoTrabajador and .Clave below
                    ' refer to the worker, not to the period or the concepts.
                    With mTRABAJADOR
                        'DETERMINAR AQUI QUE EMPLEADOS SE LES CALCULA POR CONCEPTO PROPIO.
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "0801" And mTRABAJADOR.ClaveDepartamento.Trim <> "0901" And
                            mTRABAJADOR.ClaveDepartamento.Trim <> "1301" And mTRABAJADOR.Clave.Trim <> "1375" Then
                            ' Precedence is Cap1 when it is nonzero or the concept is flagged as
                            ' captured, then Cap2, then Cap3. A captured Cap1 of 0 therefore
                            ' forces a zero premium rather than falling through to Cap2.
                            If mCONCEPTOS("41").Cap1 <> 0 Or mCONCEPTOS("41").Capturado = True Then
                                mCONCEPTOS("41").Total = mCONCEPTOS("41").Cap1
                                ' These are += accumulations, so calling this function twice for
                                ' the same worker adds the premium to the gross totals twice.
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41").Total
                                mCONCEPTOS("PERC").Total += mCONCEPTOS("41").Total
                                ' The premium is treated as wholly taxable, so Gravado always
                                ' equals Total in every branch.
                                mCONCEPTOS("41").Exento = 0.0
                                mCONCEPTOS("41").Gravado = mCONCEPTOS("41").Total - mCONCEPTOS("41").Exento
                            ElseIf mCONCEPTOS("41").Cap2 <> 0 Then
                                mCONCEPTOS("41").Total = mCONCEPTOS("41").Cap2
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41").Total
                                mCONCEPTOS("PERC").Total += mCONCEPTOS("41").Total
                                mCONCEPTOS("41").Exento = 0.0
                                mCONCEPTOS("41").Gravado = mCONCEPTOS("41").Total - mCONCEPTOS("41").Exento
                            ElseIf mCONCEPTOS("41").Cap3 <> 0 Then
                                mCONCEPTOS("41").Total = mCONCEPTOS("41").Cap3
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41").Total
                                mCONCEPTOS("PERC").Total += mCONCEPTOS("41").Total
                                mCONCEPTOS("41").Exento = 0.0
                                mCONCEPTOS("41").Gravado = mCONCEPTOS("41").Total - mCONCEPTOS("41").Exento
                            Else
                                ' Reached only when nothing was keyed in. The amount is then
                                ' derived from concepts 01, 02P, 05 and 20, which must already
                                ' hold their totals for this period.
                                Dim Sueldo As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' CALCULA PREMIO DE ASISTENCIA PARA COMPENSADOS  0120 - VIEJO
                                If .TipoTrabajador.Trim = "CA" Or .TipoTrabajador.Trim = "CAA" Or .TipoTrabajador.Trim = "CBC" Or
                                   .TipoTrabajador.Trim = "CDA" Or .TipoTrabajador.Trim = "CFA" Or
                                     .TipoTrabajador.Trim = "CG" Or .TipoTrabajador.Trim = "CH" Or .TipoTrabajador.Trim = "CI" Then
                                    ' The CA-family types get the premium with no absence check.
                                    ' For example, 01=5000, 02P=0, 05=0 and 20=1000 at a
                                    ' PremioAsistenciaCp of 0.1 give 600.
                                    mCONCEPTOS("41").Total = (mCONCEPTOS("01").Total + mCONCEPTOS("02P").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total) * gPARAMS02.PremioAsistenciaCp
                                ElseIf .TipoTrabajador.Trim = "CB" Or .TipoTrabajador.Trim = "CBB" Or .TipoTrabajador.Trim = "CC" Or
                                    .TipoTrabajador.Trim = "CD" Or .TipoTrabajador.Trim = "CE" Or .TipoTrabajador.Trim = "CF" Then

                                    ' CALCULA PREMIO DE ASISTENCIA PARA COMPENSADOS  0120 - NUEVO
                                    If fnGetFaltasPremioPuntualidadAsistencia(.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                                        ' The CB-family types use the same base and rate, but only
                                        ' when the absence count for the cut-off dates is below 2.
                                        ' With one absence they still get it; with two they keep
                                        ' whatever Total already held.
                                        mCONCEPTOS("41").Total = (mCONCEPTOS("01").Total + mCONCEPTOS("02P").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total) * gPARAMS02.PremioAsistenciaCp
                                    End If
                                End If
                                ' CALCULA PREMIO DE ASISTENCIA PARA SINDICALIZADOS
                                If (.TipoTrabajador.Trim = "SA" Or .TipoTrabajador.Trim = "SB") _
                                        AndAlso fnGetFaltasPremioPuntualidadAsistencia(.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                                    ' Worker types SA and SB need zero absences and use the
                                    ' PremioAsistenciaSp rate. The three type lists do not
                                    ' overlap, so at most one formula assigns Total. AndAlso
                                    ' limits the absence lookup to these two types.
                                    mCONCEPTOS("41").Total = (mCONCEPTOS("01").Total + mCONCEPTOS("02P").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total) * gPARAMS02.PremioAsistenciaSp
                                End If

                                ' For worker types in none of the lists, Total is not assigned in
                                ' this branch. The value concept 41 already held is therefore what
                                ' gets added to PGR1 and PERC.
                                mCONCEPTOS("PGR1").Total += mCONCEPTOS("41").Total
                                mCONCEPTOS("PERC").Total += mCONCEPTOS("41").Total
                                mCONCEPTOS("41").Exento = 0.0
                                mCONCEPTOS("41").Gravado = mCONCEPTOS("41").Total - mCONCEPTOS("41").Exento
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Any exception is only reported on screen and the function returns. Totals already
            ' incremented before the failure stay in the collection.
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund contribution (concept 42). The contribution is limited to half of a wage-based
    ''' ceiling, and the exempt part is limited by what is left of the monthly exempt allowance
    ''' after EX42 already accumulated this month. The amount is copied to 54 and 54A, and the
    ''' taxable excess goes into PSGR.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' A concept flag chooses between the daily UMA and the daily minimum wage.
                        ' AplicaUma drives the contribution cap and Exento_UMA drives the exempt
                        ' allowance, so the two can use different bases.
                        Dim Sueldo As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim SueldoExento As Double = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' For example, a daily base of 100 gives 100*30*10*0.13 = 3900, which the
                        ' halving below reduces to a contribution cap of 1950.
                        Dim Exento As Double: Exento = Sueldo * 30 * 10 * 0.13
                        ' SOLO EL 50% DE EL MAXIMO EXENTO PUEDE APLICARSE EN PLAN CAFETERIA
                        ' ES DECIR PREMIO DE ASISTENCIA, PREMIO DE PUNTUALIDAD Y CUALQUIER OTRO
                        ' VALE DESPENSA Y FONDO DE AHORRO
                        'DICIEMBRE DE 2007
                        Exento = Exento / 2

                        ' The monthly exempt allowance uses the same factor on SueldoExento, less
                        ' the exempt amount already accumulated this month. For example, 3900 -
                        ' 3000 = 900. A negative remainder is floored at 0.
                        Dim ExentoTotal As Double = SueldoExento * 30 * 10 * 0.13
                        ExentoTotal = ExentoTotal - mANUALES("EX42").AcumuladoMensual

                        ExentoTotal = IIf(ExentoTotal <= 0, 0, ExentoTotal)
                        Dim DiasMes = mPERIODO.Dias
                        ' The paid days are the sum of three day-count concepts, which must
                        ' already be computed for the period.
                        Dim DiasBase As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIAS").Total + mCONCEPTOS("DPXP").Total
                        Dim Total As Double
                        Dim Porcentaje As Double
                        Dim ParteDeEmpresa As Double
                        Dim ParteDeFaltas As Double

                        ' A captured amount is taken as is from Cap1 and is not limited by the
                        ' half-ceiling cap. Only its exempt part is limited by the remaining
                        ' allowance.
                        If mCONCEPTOS("42").Capturado = True Then
                            mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                            Total = mCONCEPTOS("42").Total
                            If Total > ExentoTotal Then
                                mCONCEPTOS("42").Exento = ExentoTotal
                            Else
                                mCONCEPTOS("42").Exento = Total
                            End If
                        Else
                            '****************************************************************
                            ' DE ACUERDO A OFICIO PR/2003/933
                            ' PORIENTE PARA OBTENER EL TOTAL DE PERCEPCIONES PARA DETERMINAR
                            ' EL MONTO MAXIMO EXENTO DE FONDO AHORRO VALES DE DESPENSA Y PREMIO
                            ' DE ASISTENCIA, SE DEBERAN CONSIDERAR LAS PERCEPCIONES TOTALES DE
                            ' LAS QUE SE DESCONTARON FALTAS, BONOS Y AGUINALDO 
                            If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                Porcentaje = gPARAMS02.FondoAhorroSp
                            Else
                                Porcentaje = gPARAMS02.FondoAhorroCp
                            End If
                            ' Sindicalized types SA and SB use FondoAhorroSp and every other type
                            ' uses FondoAhorroCp. For example, a daily wage of 500, 15 days and a
                            ' rate of 0.13 give 975.
                            Total = mTRABAJADOR.SueldoDiario * DiasBase * Porcentaje

                            ' The absence-related concept 05 adds its own share at the same rate,
                            ' capped at the contribution cap. A negative 05 adds nothing because
                            ' ParteDeFaltas keeps its default of 0.
                            If mCONCEPTOS("05").Total >= 0 Then
                                ParteDeFaltas = mCONCEPTOS("05").Total * Porcentaje
                                If ParteDeFaltas > Exento Then
                                    ParteDeFaltas = Exento
                                End If
                            End If

                            ' Any nonzero concept 14 adds a share at the same rate, including a
                            ' negative one, which lowers the total.
                            If mCONCEPTOS("14").Total <> 0 Then
                                ParteDeEmpresa = mCONCEPTOS("14").Total * Porcentaje
                            End If
                            Total += ParteDeFaltas
                            Total += ParteDeEmpresa
                            ' The whole sum is capped at the half-ceiling. In the example, 975
                            ' stays below 1950.
                            If Total > Exento Then
                                Total = Exento
                            End If

                            ' The exempt part is the smaller of the contribution and the remaining
                            ' allowance. In the example it is min(975, 900) = 900.
                            If Total > ExentoTotal Then
                                mCONCEPTOS("42").Exento = ExentoTotal
                            Else
                                mCONCEPTOS("42").Exento = Total
                            End If
                        End If
                        ' This is reassigned in both branches. In the captured branch it equals
                        ' Cap1 again.
                        mCONCEPTOS("42").Total = Total

                        ' The worker and employer fund concepts receive the same amount as 42, and
                        ' p_44, p_44A, p_43 and p_43A later work from 54 and 54A.
                        mCONCEPTOS("54A").Total = Total
                        mCONCEPTOS("54").Total = Total
                        mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                        ' Only the taxable excess joins PSGR. In the example 975 - 900 = 75 is
                        ' added. Concept 42's own Gravado is not set here.
                        mCONCEPTOS("PSGR").Total += mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund interest (concept 42A). It is wholly exempt. If the concept is not captured,
    ''' the Total already present is kept and mirrored into EX42A.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'FONDO DE AHORRO EMPRESA
        Try
            With mCONCEPTOS("42A")
                If .Capturado = True Then
                    .Total = .Cap1
                End If
                .Exento = .Total
                .Gravado = 0
                mCONCEPTOS("EX42A").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
#End Region
#Region "     NO CONSIDERADAS PERCEPCIONES"
    ''' <summary>
    ''' Refund of the worker's savings fund (concept 44). The amount is either the first nonzero
    ''' captured field or, when not captured, the remaining balance of fund 54. The whole amount is
    ''' exempt.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("44")
                ' A captured concept whose three fields are all zero yields 0. It does not fall
                ' back to the balance.
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a balance entry for 54, Total keeps its previous value.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' This plain assignment resets EX44, so p_44 must run before p_44A, which adds to
                ' it.
                mCONCEPTOS("EX44").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Refund of the employer's savings fund (concept 44A). It follows the same rules as p_44 but
    ''' uses the balance of fund 54A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS("44A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' This adds to the value p_44 just set. For example, 8000 from p_44 plus 8000 here
                ' leaves EX44 at 16000. Running this function first would let p_44 overwrite it.
                mCONCEPTOS("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund settlement for the worker (concept 43). Only Total is set, with no exempt or
    ''' taxable split.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("43")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Division binds before subtraction, so only half of concept 71 is deducted.
                    ' For example, a yearly 54 of 12000 and a 71 of 2000 give 11000.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Employer counterpart of p_43 with the same captured precedence and the same formula on
    ''' concepts 54 and 71.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("43A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Grocery vouchers (concept 45). The amount is computed only when month-end is reached and
    ''' capped at a wage-based ceiling. The exempt part is copied to 49 and EX49 and the taxable
    ''' rest goes into PSGR. The excluded departments get a token 1, and workers with no concept 01
    ''' pay can only receive a captured amount.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim DiasMes As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim Sueldo As Double = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim SueldoExento As Double = IIf(mCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim Exento As Double
                        Dim ExentoTotal As Double
                        Dim DiasBase As Double
                        Dim Total As Double: Total = 0.0
                        Dim Porcentaje As Double
                        Dim ExentoFinal As Double
                        Dim ParteDeFaltas As Double

                        ' The monthly exempt allowance is 30 days of the chosen daily base, less
                        ' the EX49 already exempted this month, floored at 0 and then passed
                        ' through Redondea. For example, 100*30 - 0 = 3000.
                        ExentoTotal = SueldoExento * 30
                        ExentoTotal = ExentoTotal - mCONCEPTOSANUALES("EX49").AcumuladoMensual
                        ExentoTotal = IIf(ExentoTotal <= 0, 0, ExentoTotal)

                        ExentoTotal = Redondea(ExentoTotal)

                        ' The contribution cap uses 30.4 days rather than 30. For example, a base
                        ' of 100 gives 3040.
                        Exento = Sueldo * 30.4

                        Exento = Redondea(Exento)

                        ' The formula applies only when concept 01 has a nonzero total for the
                        ' period.
                        If mCONCEPTOS("01").Total <> 0 Then
                            'DETERMINAR AQUI QUE EMPLEADOS SE LES CALCULA. POR CONCEPTO PROPIO.
                            If mTRABAJADOR.ClaveDepartamento.Trim = "0801" Or
                                mTRABAJADOR.ClaveDepartamento.Trim = "0901" Or
                                mTRABAJADOR.ClaveDepartamento.Trim = "1301" Or
                                mTRABAJADOR.Clave.Trim = "1375" Then

                                ' That token amount is also treated as wholly exempt, so EX49
                                ' records 1 for these workers.
                                mCONCEPTOS("45").Total = 1 ' SE LE PAGA EL MINIMO PARA QUE APAREZCA EN DISPERSION
                                mCONCEPTOS("45").Exento = mCONCEPTOS("45").Total
                                mCONCEPTOS("EX49").Total = mCONCEPTOS("45").Exento
                            Else
                                DiasBase = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DIAS").Total + mCONCEPTOS("DPXP").Total
                                ' Days already accumulated this month are added to the period's
                                ' days, so the month-end run covers the whole month.
                                DiasBase += mCONCEPTOSANUALES("DVIG").AcumuladoMensual + mCONCEPTOSANUALES("DIAS").AcumuladoMensual + mCONCEPTOSANUALES("DPXP").AcumuladoMensual


                                If mCONCEPTOS("45").Capturado = True Then
                                    Total = mCONCEPTOS("45").Cap1

                                    If Total > ExentoTotal Then
                                        ExentoFinal = ExentoTotal
                                    Else
                                        ExentoFinal = Total
                                    End If
                                Else
                                    ' Outside month-end nothing is computed, Total stays 0, and
                                    ' the guard below leaves concept 45 untouched.
                                    If mPERIODO.IsMesFin = True Then
                                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                            Porcentaje = gPARAMS02.ValesDespensaSp
                                            ' For example, a daily wage of 400, 30 days and a rate
                                            ' of 0.1 give 1200 before the absence share.
                                            Total = mTRABAJADOR.SueldoDiario * DiasBase * Porcentaje
                                        Else
                                            Porcentaje = gPARAMS02.ValesDespensaCp
                                            Total = mTRABAJADOR.SueldoDiario * DiasBase * Porcentaje
                                        End If


                                        If mCONCEPTOS("05").Total >= 0 Then
                                            ParteDeFaltas = mCONCEPTOS("05").Total * Porcentaje
                                        End If
                                        Total = Total + ParteDeFaltas

                                        ' Rounding happens before the cap, so a result above 3040
                                        ' becomes exactly the cap.
                                        Total = Redondea(Total)

                                        If Total > Exento Then
                                            Total = Exento
                                        End If

                                        'DETERMINAR QUE PARTES SON EXCENTAS Y CUALES NO.
                                        If Total > ExentoTotal Then
                                            ExentoFinal = ExentoTotal
                                        Else
                                            ExentoFinal = Total
                                        End If

                                    End If
                                End If

                                ' A zero or negative result, including a captured Cap1 of 0,
                                ' writes nothing, so concepts 45, 49 and EX49 keep their earlier
                                ' values.
                                If Total > 0.0 Then
                                    mCONCEPTOS("45").Total = Total
                                    mCONCEPTOS("45").Exento = ExentoFinal
                                    ' Concept 49 mirrors only the exempt part of the vouchers, and
                                    ' PSGR receives the difference.
                                    mCONCEPTOS("49").Total = ExentoFinal
                                    mCONCEPTOS("49").Exento = ExentoFinal
                                    mCONCEPTOS("EX49").Total = ExentoFinal
                                    mCONCEPTOS("PSGR").Total += mCONCEPTOS("45").Total - mCONCEPTOS("49").Exento
                                End If
                            End If

                        Else
                            ' Without concept 01 pay, a captured amount is still written in full,
                            ' with no greater-than-zero guard.
                            If mCONCEPTOS("45").Capturado = True Then
                                Total = mCONCEPTOS("45").Cap1

                                If Total > ExentoTotal Then
                                    ExentoFinal = ExentoTotal
                                Else
                                    ExentoFinal = Total
                                End If
                                mCONCEPTOS("45").Total = Total
                                mCONCEPTOS("45").Exento = ExentoFinal
                                mCONCEPTOS("49").Total = ExentoFinal
                                mCONCEPTOS("49").Exento = ExentoFinal
                                mCONCEPTOS("EX49").Total = ExentoFinal
                                mCONCEPTOS("PSGR").Total += mCONCEPTOS("45").Total - mCONCEPTOS("49").Exento
                            Else
                                ' With neither concept 01 pay nor a capture, the vouchers are
                                ' zeroed and 49 and EX49 are left as they were.
                                mCONCEPTOS("45").Total = 0
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker key to identify whose calculation failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Incapacity subsidy (concept 46). It is computed only when the Subsidio_Incap parameter is
    ''' nonzero, and that parameter also decides whether the amount is taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If gPARAMS02.Subsidio_Incap <> 0 Then
                        If mCONCEPTOS("46").Cap1 <> 0 Then
                            ' Cap1 is a day count paid at 40% of the daily wage. For example, 500
                            ' * 0.4 * 3 days = 600. Cap2 is a day count at the full wage and Cap3
                            ' is a fixed amount.
                            mCONCEPTOS("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * mCONCEPTOS("46").Cap1
                        ElseIf mCONCEPTOS("46").Cap2 <> 0 Then
                            mCONCEPTOS("46").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("46").Cap2
                        ElseIf mCONCEPTOS("46").Cap3 <> 0 Then
                            mCONCEPTOS("46").Total = mCONCEPTOS("46").Cap3
                        End If
                        ' Mode 1 makes the whole amount taxable and mode 2 makes it wholly exempt.
                        ' Any other nonzero mode leaves the existing split untouched. If no Cap
                        ' field is set, Total keeps its previous value.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS("46").Exento = 0
                            mCONCEPTOS("46").Gravado = mCONCEPTOS("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS("46").Exento = mCONCEPTOS("46").Total
                            mCONCEPTOS("46").Gravado = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net-pay adjustment (concept 50). Its Total is the first nonzero Cap field, or the existing
    ''' value when none is set, and it is fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If mCONCEPTOS("50").Cap1 <> 0 Then
                    .Item("50").Total = mCONCEPTOS("50").Cap1
                ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                    .Item("50").Total = mCONCEPTOS("50").Cap2
                ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                    .Item("50").Total = mCONCEPTOS("50").Cap3
                End If
                ' The adjustment is added to PGR1 only, not to PERC as the premium is.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("50").Total
                .Item("50").Exento = 0.0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Manual adjustment 890Z. Only a captured Cap1 sets it, and it is not added to any running
    ''' total here.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction-side counterpart of p_890Z_AJUSTE_ for concept 590Z, with the same captured-only
    ''' rule.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Deduction 51 is delegated entirely to CalculaISRNominaSegunTabla with the same worker,
    ''' period and concepts. The function is Overridable, so a derived class can replace the whole
    ''' calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
End Class
