' Computes payroll concept amounts for savings-fund refunds and liquidations, grocery vouchers,
' disability payments and several taxable adjustments. Each method reads and writes entries of the
' shared concept collection, keyed by concept code. A concept flagged Capturado usually takes
' Cap1, or the first nonzero of Cap1, Cap2 and Cap3; otherwise its value comes from balances,
' other concepts or the global parameters in gPARAMS02. Results go into Total, are split into
' Exento and Gravado, and are added with += to running accumulators such as PGR1, PSGR, EX46 and
' EX49, so call order matters. None of the functions has a Return, so their only effect is on the
' concept objects, and each one catches any exception and shows its message in a dialog box.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

    '------------------------------------------
    '   CONCEPTOS PRESTACIONES
    '------------------------------------------
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured concept takes its first nonzero capture field, so Cap1 = 0 and Cap2 = 250
        ' give 250, and all three at zero clear the total. An uncaptured concept copies the Saldo
        ' of balance 54, and its Total is left untouched when that balance is missing.
        Try
            Dim conc As CLS_CONCEPTO = mCONCEPTOS.Item("44")
            If conc.Capturado = True Then
                If conc.Cap1 <> 0 Then
                    conc.Total = conc.Cap1()
                ElseIf conc.Cap2 <> 0 Then
                    conc.Total = conc.Cap2()
                ElseIf conc.Cap3 <> 0 Then
                    conc.Total = conc.Cap3()
                Else
                    conc.Total = 0
                End If
            Else
                If mSALDOS.Item("54") IsNot Nothing Then
                    conc.Total = mSALDOS.Item("54").Saldo
                End If
            End If
            ' The refund is reported with zero exempt and zero taxable parts in both the captured
            ' and the balance path.
            conc.Exento = 0
            conc.Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_44, applied to concept 44A, with balance 54A as the fallback instead of
    ''' 54.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conc As CLS_CONCEPTO = mCONCEPTOS.Item("44A")
            If conc.Capturado = True Then
                If conc.Cap1 <> 0 Then
                    conc.Total = conc.Cap1()
                ElseIf conc.Cap2 <> 0 Then
                    conc.Total = conc.Cap2()
                ElseIf conc.Cap3 <> 0 Then
                    conc.Total = conc.Cap3()
                Else
                    conc.Total = 0
                End If
            Else
                If mSALDOS.Item("54A") IsNot Nothing Then
                    conc.Total = mSALDOS.Item("54A").Saldo
                End If
            End If
            conc.Exento = 0
            conc.Gravado = 0
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured liquidation uses the first nonzero capture field or zero. Exento and Gravado are
    ''' not touched by this method.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conc As CLS_CONCEPTO = mCONCEPTOS.Item("43")
            If conc.Capturado = True Then
                If conc.Cap1 <> 0 Then
                    conc.Total = conc.Cap1()
                ElseIf conc.Cap2 <> 0 Then
                    conc.Total = conc.Cap2()
                ElseIf conc.Cap3 <> 0 Then
                    conc.Total = conc.Cap3()
                Else
                    conc.Total = 0
                End If
            Else
                ' Division binds tighter than subtraction, so only half of concept 71 is removed:
                ' 1000 accumulated in 54 and 200 in 71 give 900, not 400.
                conc.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Identical to p_43, including its reads of concepts 54 and 71 rather than A-suffixed codes,
    ''' but the result is written to concept 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim conc As CLS_CONCEPTO = mCONCEPTOS.Item("43A")
            If conc.Capturado = True Then
                If conc.Cap1 <> 0 Then
                    conc.Total = conc.Cap1()
                ElseIf conc.Cap2 <> 0 Then
                    conc.Total = conc.Cap2()
                ElseIf conc.Cap3 <> 0 Then
                    conc.Total = conc.Cap3()
                Else
                    conc.Total = 0
                End If
            Else
                conc.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines the two fund refunds and concept 28 into 44Z and then zeroes those three sources,
    ''' so it must run after p_44 and p_44A. A second run would find the sources already at zero.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When 44Z is captured but all three capture fields are zero, it keeps whatever
                ' Total it already had, unlike p_44, which clears it.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1()
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2()
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3()
                    End If
                Else
                    ' Example: 44 = 500, 44A = 500 and 28 = 120 give 44Z = 1120.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Zeroing the sources leaves the combined amount counted once, inside 44Z only.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the grocery-voucher concept 45 from paid days, prorates it against a monthly
    ''' ceiling, and splits it into an exempt part, also written to EX49, and a taxable excess that
    ''' is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'VDDIAS=DIAS PAGADOS

        Dim TRAB As CLS_TRABAJADORc
        Try
            Dim PER As CLS_PERIODO = mPERIODO
            TRAB = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANU As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim SalarioMin, SalarioMinGral, MontoExen, MontoAntes, MontoOriginal As Double
            Dim DiasMes As Integer
            ' Days in the calendar month of the period's start date, e.g. 28 for a February in a
            ' non-leap year; used to prorate monthly amounts.
            DiasMes = DateTime.DaysInMonth(Year(PER.FechaInicial), Month(PER.FechaInicial))
            Dim DiasPag As Double
            ' Paid days start as the sum of several day concepts; e.g. DNOM 15 and DVAC 2, with
            ' the rest zero, give 17.
            DiasPag = CON.Item("DNOM").Total + CON.Item("DVAC").Total + CON.Item("DFXV").Total +
                      CON.Item("DPEND").Total + CON.Item("DIASC").Total + CON.Item("DIASZ").Total +
                      CON.Item("SEPD").Total
            ' Workers whose TipoTrabajador does not start with S also lose the DINCAP, DIASM and
            ' DIAST days; S workers keep them.
            If Mid(TRAB.TipoTrabajador.Trim, 1, 1) <> "S" Then
                DiasPag -= CON.Item("DINCAP").Total + CON.Item("DIASM").Total +
                           CON.Item("DIAST").Total
            End If
            ' These absence concepts are subtracted for every worker type.
            DiasPag = DiasPag - CON.Item("DIASF").Total - CON.Item("DIASJ").Total - CON.Item("DIASP").Total -
                      CON.Item("DIASR").Total - CON.Item("DIASS").Total - CON.Item("DIASX").Total
            ' Two separate flags choose the bases. AplicaUma = "SI" picks UMA_Diario for the
            ' voucher ceiling, while Exento_UMA picks the base for the exempt limit, so the two
            ' bases can differ.
            SalarioMin = IIf(CON.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalarioMinGral = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' A month is counted as 30.4 days. With a base of 100 the ceiling is 3040, and
            ' MontoAntes prorates it, e.g. 3040 / 30 * 15 = 1520.
            MontoOriginal = SalarioMin * 30.4
            MontoAntes = MontoOriginal / DiasMes * DiasPag
            MontoExen = SalarioMinGral * 30.4
            ' The exempt limit is reduced by what EX49 has already accumulated this month and is
            ' floored at zero: 3040 - 1000 = 2040, while 3040 - 3500 gives 0.
            MontoExen = MontoExen - ANU.Item("EX49").AcumuladoMensual
            MontoExen = IIf(MontoExen <= 0, 0, MontoExen)
            Dim vdmonto, vgravado, VDMONTOE As Double
            ' A captured voucher uses Cap1 as is, without the MontoAntes cap. vgravado then holds
            ' the smaller of the amount and the exempt limit, and it is stored as the exempt part.
            If CON.Item("45").Capturado = True Then
                vdmonto = CON.Item("45").Cap1
                If vdmonto > MontoExen Then vgravado = MontoExen Else vgravado = vdmonto
            Else
                vdmonto = 0
                CON.Item("45").Total = 0
                ' Cap3 records the paid days used in the uncaptured calculation.
                CON.Item("45").Cap3 = DiasPag
                VDMONTOE = 0
                ' S workers get the ValesDespensaSc amount prorated over the month. Other workers
                ' get ValesDespensaCp applied as a factor to daily salary times paid days, e.g.
                ' 400 * 17 * 0.1 = 680.
                If Mid(TRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    VDMONTOE = gPARAMS02.ValesDespensaSc
                    vdmonto = VDMONTOE / DiasMes * DiasPag
                Else
                    VDMONTOE = gPARAMS02.ValesDespensaCp
                    vdmonto = TRAB.SueldoDiario * DiasPag * VDMONTOE
                End If
                ' Example: vdmonto 1600, MontoAntes 1520 and MontoExen 2040 give a voucher of 1520
                ' that is fully exempt.
                If vdmonto > MontoAntes Then vdmonto = MontoAntes
                If vdmonto > MontoExen Then vgravado = MontoExen Else vgravado = vdmonto

            End If


            ' Totals are written only for a positive voucher. The exempt part goes to both
            ' 45.Exento and EX49, and the excess is added to PSGR: a voucher of 1520 with an
            ' exempt limit of 540 adds 980.
            If vdmonto > 0 Then
                CON.Item("45").Total = vdmonto
                CON.Item("EX49").Total = vgravado
                CON.Item("45").Exento = vgravado
                CON.Item("PSGR").Total += (CON.Item("45").Total - CON.Item("45").Exento)
            End If
        Catch ex As Exception
            ' TRAB is declared before the Try block so this handler can show the worker's Clave.
            System.Windows.Forms.MessageBox.Show("p_45_ValesDespensa_ (" & TRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs only when Subsidio_Incap is nonzero, and the first nonzero capture field picks the
    ''' formula. With a daily salary of 500, Cap1 = 3 gives 600 and Cap2 = 3 gives 1500, while Cap3
    ''' is taken directly as the amount.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        '   VSPOCAMONTO = SD * .4 * VSPOCANUM
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        '   VSPOCAMONTO = SD * VSPOCANUM
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3

                    End If
                    ' Mode 1 makes the whole total taxable and mode 2 makes it exempt. Any other
                    ' nonzero mode computes Total but leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0

                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total

                        .Item("46").Gravado = 0
                    End If
                End If

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 46A sets only its own Total from Cap1, and 46B to 46D keep their values.
    ''' Otherwise the worker's disability record fills all four concepts 46A to 46D, so this method
    ''' must run before p_46B, p_46C and p_46D, which only mark those totals exempt.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)



        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim dias As Integer
            Dim tipo, clasificacion As String


            If cCONCEPTOS.Item("46A").Capturado Then
                cCONCEPTOS.Item("46A").Total = cCONCEPTOS.Item("46A").Cap1

            Else
                'para obtener la Incapacidad
                'primero buscamos la incapacidad anteriomente registrada con el metodo LOADINCAPACIDADES_ANTERIOR ya que las incapacidades que se piden hoy apartir 01 julio 2019 las
                'capturan los clientes  con otro modalidad; con el procedimiento siguiente, por lo tanto se maneja  lo siguiente:
                'VALIDA INCAPACIDAD REALIZADA ANTES DEL 01 JULIO

                Dim expresion, c_clave As String


                c_clave = cTRABAJADOR.Clave

                ' Single quotes in the key are doubled so the DataTable.Select filter expression
                ' stays well formed.
                expresion = "(CLAVE_TRABAJADOR = '" & c_clave.Trim.Replace("'", "''") & "')"

                ' Keeps the rows of the global table gdtINCAPACIDADESANTI whose CLAVE_TRABAJADOR
                ' equals the worker's key.
                Dim drARRAY() As DataRow = gdtINCAPACIDADESANTI.Select(expresion)

                Dim vsincap As Double
                Dim vsindem As Double
                Dim vsincatres As Double
                Dim vsinctotal As Double

                ' Only the first matching row is used. With no match, all four amounts stay zero
                ' and are written as zero below, clearing any earlier totals.
                If drARRAY.Length > 0 Then

                    With drARRAY(0)

                        ' CInt rounds a fractional duracion to a whole number of days.
                        dias = CInt(.Item("duracion"))
                        tipo = .Item("tipo")
                        clasificacion = .Item("clasificacion")

                        vsincap = 0
                        vsindem = 0
                        vsincatres = 0
                        vsinctotal = 0

                        'SI SON MAS DE 3 DIAS DESCONTAR LOS 3 PRIMEROS DIAS PARA NO PAGAR DOS VECES LOS 3 PRIMEROS 

                        If tipo.Trim = "EG" Then                         '  TIPO "EG" == INCAPACIDAD GENERAL
                            ' Example: a general incapacity of 7 days whose classification starts
                            ' with 2 becomes 4 days, while 3 days or fewer keep their full count.
                            ' Other types are never shortened.
                            If Mid(clasificacion, 1, 1) = "2" And dias > 3 Then
                                dias = dias - 3
                            End If
                        End If

                        '------------------------------------------------------------------------------------------------------------------------------------------------'

                        'EN ESTA CADENA; BUSCO EL FACTOR, SI ESTA DENTRO DE LA CADENA
                        If InStr(",CB,CC,CD,CE,SA,", "," & cTRABAJADOR.TipoFactor.Trim & ",") > 0 Then
                            '-------
                            If tipo.Trim = "EG" Then                        '  TIPO "EG" == INCAPACIDAD GENERAL
                                ' The commas around both the list and the factor make InStr match
                                ' whole codes only, so CB matches but a bare B does not. With a
                                ' listed factor, a general incapacity splits daily salary into 40%
                                ' for 46A and 60% for 46B, e.g. 300 * 4 days gives 480 and 720.
                                vsincap = cTRABAJADOR.SueldoDiario * dias * 0.4
                                vsindem = cTRABAJADOR.SueldoDiario * dias * 0.6
                                vsincatres = 0
                                vsinctotal = 0
                            Else
                                If tipo.Trim = "AT" Or tipo.Trim = "RT" Then      ' TIPO "AT" / "RT" == RIESGO DE TRABAJO
                                    vsincap = 0
                                    vsindem = 0
                                    ' Work-risk days are paid in full at the integrated salary
                                    ' into 46C; both factor branches do the same.
                                    vsincatres = cTRABAJADOR.SueldoIntegrado * dias
                                    vsinctotal = 0
                                End If
                                If tipo.Trim = "POS" Or tipo.Trim = "ENL" Or tipo.Trim = "PRE" Or tipo.Trim = "MAT" Then     ' TIPO "MAT" == MATERNA
                                    vsincap = 0
                                    vsindem = 0
                                    vsincatres = 0
                                    ' POS, ENL, PRE and MAT go in full to 46D at the integrated
                                    ' salary. A tipo matching none of the listed codes leaves all
                                    ' four amounts at zero.
                                    vsinctotal = cTRABAJADOR.SueldoIntegrado * dias
                                End If
                            End If
                        Else
                            ' Without a listed factor, a general incapacity pays nothing into 46A
                            ' and pays 60% of the integrated salary, not the daily salary, into
                            ' 46B.
                            If tipo.Trim = "EG" Then
                                vsincap = 0
                                vsindem = cTRABAJADOR.SueldoIntegrado * dias * 0.6
                                vsincatres = 0
                                vsinctotal = 0
                            Else
                                If tipo.Trim = "AT" Or tipo.Trim = "RT" Then      ' TIPO "AT" / "RT" == RIESGO DE TRABAJO
                                    vsincap = 0
                                    vsindem = 0
                                    vsincatres = cTRABAJADOR.SueldoIntegrado * dias
                                    vsinctotal = 0
                                End If
                                If tipo.Trim = "POS" Or tipo.Trim = "ENL" Or tipo.Trim = "PRE" Or tipo.Trim = "MAT" Then     ' TIPO "MAT" == MATERNA
                                    vsincap = 0
                                    vsindem = 0
                                    vsincatres = 0
                                    vsinctotal = cTRABAJADOR.SueldoIntegrado * dias
                                End If
                            End If
                        End If
                    End With
                End If

                ' All four totals are overwritten on every uncaptured run.
                cCONCEPTOS.Item("46A").Total = vsincap    '  CONCEPTO 40% DE INCAPACIDAD GENERAL CON FACTOR
                cCONCEPTOS.Item("46B").Total = vsindem    '  CONCEPTO 60% DE INCAPACIDAD GENERAL
                cCONCEPTOS.Item("46C").Total = vsincatres    '  CONCEPTO TODOS LOS DIAS DE INCAP DE RIESGO DE TRABAJO
                cCONCEPTOS.Item("46D").Total = vsinctotal    '  CONCEPTO TODOS LOS DIAS DE INCAP DE POS, ENL, PRE y MAT

            End If

            'ASIGNAR CONCEPTO EXENTO
            cCONCEPTOS("46A").Exento = cCONCEPTOS("46A").Total
            cCONCEPTOS("46A").Gravado = 0
            ' Runs for both captured and computed values. EX46 accumulates with +=, so the methods
            ' for 46A through 46E each add their exempt amount once per call.
            cCONCEPTOS("EX46").Total += cCONCEPTOS("46A").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' A captured 46B takes Cap1; otherwise it keeps the Total left by p_46A. The whole amount is
    ''' made exempt and added to EX46.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS



            If cCONCEPTOS.Item("46B").Capturado Then
                cCONCEPTOS.Item("46B").Total = cCONCEPTOS.Item("46B").Cap1
            End If

            'ASIGNACION DEL 60% DE SUELDO DIARIO
            'ASIGNAR CONCEPTO EXENTO

            cCONCEPTOS("46B").Exento = cCONCEPTOS("46B").Total
            cCONCEPTOS("46B").Gravado = 0
            cCONCEPTOS("EX46").Total += cCONCEPTOS("46B").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as p_46B, applied to concept 46C, whose uncaptured Total comes from p_46A's work-risk
    ''' branch.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If cCONCEPTOS.Item("46C").Capturado Then
                cCONCEPTOS.Item("46C").Total = cCONCEPTOS.Item("46C").Cap1

            End If

            'ASIGNAR CONCEPTO EXENTO

            cCONCEPTOS("46C").Exento = cCONCEPTOS("46C").Total
            cCONCEPTOS("46C").Gravado = 0
            cCONCEPTOS("EX46").Total += cCONCEPTOS("46C").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_46B, applied to concept 46D, whose uncaptured Total comes from p_46A.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If cCONCEPTOS.Item("46D").Capturado Then
                cCONCEPTOS.Item("46D").Total = cCONCEPTOS.Item("46D").Cap1

            End If

            'ASIGNAR CONCEPTO EXENTO

            cCONCEPTOS("46D").Exento = cCONCEPTOS("46D").Total
            cCONCEPTOS("46D").Gravado = 0
            cCONCEPTOS("EX46").Total += cCONCEPTOS("46D").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same exempt handling, applied to 46E. p_46A never sets 46E, so an uncaptured 46E uses
    ''' whatever Total the concept already holds.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS.Item("46E").Capturado Then
                cCONCEPTOS.Item("46E").Total = cCONCEPTOS.Item("46E").Cap1

            End If

            'ASIGNACION DEL 60% SUELDO DIARIO DE TRABAJADOR NUEVO AL IMSS  
            ' EL CRITERIO ES EL MISMO QUE CON GENERAL 
            'ASIGNAR CONCEPTO EXENTO

            cCONCEPTOS("46E").Exento = cCONCEPTOS("46E").Total
            cCONCEPTOS("46E").Gravado = 0
            cCONCEPTOS("EX46").Total += cCONCEPTOS("46E").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured 47 takes Cap1; otherwise it keeps its Total. The full amount is added to PGR1 and
    ''' reported as taxable, since Exento is set to zero.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS.Item("47").Capturado Then
                cCONCEPTOS.Item("47").Total = cCONCEPTOS.Item("47").Cap1

            End If
            ' PGR1 receives the whole total, so adding it before the split gives the same result
            ' as adding it after.
            cCONCEPTOS("PGR1").Total += cCONCEPTOS("47").Total

            cCONCEPTOS("47").Exento = 0
            cCONCEPTOS("47").Gravado = cCONCEPTOS("47").Total - cCONCEPTOS("47").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same taxable pattern as p_47, applied to concept 48.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If cCONCEPTOS.Item("48").Capturado Then
                cCONCEPTOS.Item("48").Total = cCONCEPTOS.Item("48").Cap1

            End If
            cCONCEPTOS("PGR1").Total += cCONCEPTOS("48").Total
            cCONCEPTOS("48").Exento = 0
            cCONCEPTOS("48").Gravado = cCONCEPTOS("48").Total - cCONCEPTOS("48").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same taxable pattern as p_47, applied to concept 49Y.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS.Item("49Y").Capturado Then
                cCONCEPTOS.Item("49Y").Total = cCONCEPTOS.Item("49Y").Cap1

            End If
            cCONCEPTOS("PGR1").Total += cCONCEPTOS("49Y").Total

            cCONCEPTOS("49Y").Exento = 0
            cCONCEPTOS("49Y").Gravado = cCONCEPTOS("49Y").Total - cCONCEPTOS("49Y").Exento
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same taxable pattern as p_47, applied to concept 49Z.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If cCONCEPTOS.Item("49Z").Capturado Then
                cCONCEPTOS.Item("49Z").Total = cCONCEPTOS.Item("49Z").Cap1

            End If
            cCONCEPTOS("PGR1").Total += cCONCEPTOS("49Z").Total

            cCONCEPTOS("49Z").Exento = 0
            cCONCEPTOS("49Z").Gravado = cCONCEPTOS("49Z").Total - cCONCEPTOS("49Z").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does not check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes the total, and
    ''' with all three at zero the existing Total is kept. The result is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same taxable pattern as p_47, applied to concept 50B.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("50B").Capturado Then
                    .Item("50B").Total = .Item("50B").Cap1
                End If
                .Item("PGR1").Total += .Item("50B").Total
                .Item("50B").Exento = 0
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try
    End Function

End Class
