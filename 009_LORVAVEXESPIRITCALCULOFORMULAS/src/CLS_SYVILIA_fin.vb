' Calculates the settlement run for one worker by filling a shared concept collection in a fixed
' order: overtime, retirement bonus, indemnity and seniority premium, savings-fund liquidation and
' income tax, alongside the deductions and totals inherited from CLS_SYVILIA. Every step reads and
' writes totals keyed by concept codes in mCONCEPTOS, so later steps depend on what earlier ones
' left. PGR1 is the main example: the overtime step adds to it, and the tax step reads it together
' with the monthly accumulations in mANUALES. ProcesarCalculoFiniquito is the entry point that
' fixes this order. Each function here shows its error in a message box and returns, and only the
' entry point also rethrows.
Imports System.Windows.Forms
Imports LORVAVEX.DAL
Imports LORVAVEX.BO
Imports LORVAVEX.ESPIRIT.BO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_SYVILIA_fin
    Inherits CLS_SYVILIA

#Region "HORAS EXTRAS FINIQUITOS"
    ''' <summary>
    ''' Splits overtime pay for concepts 10, 11, 17 and 18 into exempt and taxed parts. The exempt
    ''' share goes to the EX concepts and the taxed share is added to PGR1. The exempt ceiling is
    ''' five times a daily reference amount, doubled when concept 10 has 9 or more captured units.
    ''' Concept 17 may only use what concept 10 left of that ceiling, and concept 18 only what 10
    ''' and 17 left. mPERIODO and mCONCEPTOSHrs are not read, and the function returns Nothing.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' se calcula de acuerdo a  LFT Art. 66, 67 y 68
        ' Se refiere a la proporcion del tiempo extraordinario sobre 
        ' la jornada ordinaria de trabajo.
        'los cruces entre semanas no estan considerados dentro de estos calculos
        ' el numero de concepto utilizado para las Horas extras dobles en CLS_SYVILIA es &10&
        'el numero de concepto utilizado para las Horas extras triples en CLS_SYVILIA es &11&
        '--------------------------------------------------------------------
        '---  Function  p_10_HORAS_EXTRAS_FIN
        '--------------------------------------------------------------------
        'Calcula las horas extras del finiquito
        '--------------------------------------------------------------------
        Try
            ' Clears the totals this function rebuilds, so a second run over the same collection
            ' does not keep earlier amounts. PGR1 is not cleared and is only added to below.
            With mCONCEPTOS
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                .Item("EX17").Total = 0
                'Esta parte calcula a horas de acuerdo a las horas capturadas
                Dim idfactor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                ' idfactor above is 1 when concept 10 has fewer than 9 captured units and 2
                ' otherwise. It multiplies the exempt ceiling of concepts 10, 17 and 18, not only
                ' 10.
                Dim mTOPEMINIMO As Double
                Dim mTOPEEXENTO As Double

                'calculamos los horas extras dobles
                If .Item("10").Capturado() Then

                    ' Cap1 is a count priced at twice one eighth of the daily wage, and Cap2 is a
                    ' direct amount; only one of them may be filled. Example: SueldoDiario 400 and
                    ' Cap1 3 give 400 / 8 * 2 * 3 = 300. If both or neither are nonzero, the total
                    ' stays at the zero set above.
                    If (.Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0) Then
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If (.Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0) Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Picks the reference amount from gPARAMS02 by the concept's Exento_UMA flag;
                    ' the ceiling is five of those, times idfactor. Example: a reference of 100
                    ' with idfactor 1 gives a ceiling of 500.
                    mTOPEMINIMO = IIf(.Item("10").Exento_UMA = False, gPARAMS02.SalarioMinimoDf, gPARAMS02.UMA_Diario)
                    mTOPEEXENTO = (mTOPEMINIMO * 5) * idfactor
                    ' A worker earning at or below the reference gets the whole amount exempt, and
                    ' nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= mTOPEMINIMO Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the amount is exempt, up to the ceiling. With a total of
                        ' 300 and a ceiling of 500, 150 is exempt and 150 goes to PGR1. With a
                        ' total of 1200, half is 600, which exceeds 500, so 500 is exempt and 700
                        ' goes to PGR1.
                        If (.Item("10").Total / 2 <= mTOPEEXENTO) Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = (mTOPEEXENTO)
                            .Item("PGR1").Total += (.Item("10").Total - (mTOPEEXENTO))
                            .Item("10").Exento = (mTOPEEXENTO)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If


                    End If
                End If

                'verificamos si existen Horas extras triples
                If .Item("11").Capturado() Then

                    ' Triple overtime is priced at three eighths of the daily wage per unit, taken
                    ' only from Cap1. It is fully taxed, so the whole amount is added to PGR1.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1

                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If
                If .Item("17").Capturado() Then
                    If (.Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0) Then
                        ' Concept 17 multiplies the full daily wage by 2 per Cap1 unit, without
                        ' the division by 8 used for concept 10.
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("17").Cap1
                    End If
                    If (.Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0) Then
                        .Item("17").Total = (.Item("17").Cap2)
                    End If

                    mTOPEMINIMO = IIf(.Item("17").Exento_UMA = False, gPARAMS02.SalarioMinimoDf, gPARAMS02.UMA_Diario)
                    mTOPEEXENTO = (mTOPEMINIMO * 5) * idfactor
                    If mTRABAJADOR.SueldoDiario <= mTOPEMINIMO Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The ceiling is shared with concept 10, so EX10 counts against it.
                        ' Example: ceiling 500, EX10 150 and a concept 17 total of 600 give 300 +
                        ' 150 = 450, which fits, so 300 is exempt. With a total of 800, 400 + 150
                        ' exceeds the ceiling, so 500 - 150 = 350 is exempt and 450 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mTOPEEXENTO Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = (mTOPEEXENTO) - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = (mTOPEEXENTO) - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado() Then
                    'Calculamos Hras EX dobles en una Semana de Descanso
                    If (.Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0) Then
                        ' Priced like concept 17: Cap1 units of twice the daily wage, or a direct
                        ' amount in Cap2.
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * .Item("18").Cap1
                    End If
                    If (.Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0) Then
                        .Item("18").Total = (.Item("18").Cap2)
                    End If

                    mTOPEMINIMO = IIf(.Item("18").Exento_UMA = False, gPARAMS02.SalarioMinimoDf, gPARAMS02.UMA_Diario)
                    mTOPEEXENTO = (mTOPEMINIMO * 5) * idfactor
                    If mTRABAJADOR.SueldoDiario <= mTOPEMINIMO Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The shared ceiling now subtracts both EX10 and EX17, and Math.Max keeps
                        ' the exempt part from dropping below zero when those two already use up
                        ' the ceiling.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mTOPEEXENTO Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = Math.Max(0, (mTOPEEXENTO) - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = .Item("EX18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' Inside the above-reference branch, an exempt result of zero or less is
                        ' replaced by 0.01 in EX18 only; Exento and Gravado of 18 keep the values
                        ' set just before.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01
                    End If
                End If
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so ProcesarCalculoFiniquito continues with
            ' whatever totals were written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Primas y demas"

    ''' <summary>
    ''' Fills concept 32. Captured values win in the order Cap1 (days times daily wage), then Cap2,
    ''' then Cap3, else zero. When not captured, it uses the first nonzero of amount, months or days
    ''' from mFINIQUITO and stores the equivalent days in Cap1, counting a month as 30 days.
    ''' </summary>
    Public Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        '--------------------------------------------------------------------
        '--- FUNCTION p_32_GratificacionRetiro
        '--------------------------------------------------------------------
        '   Calculo de  Gratificacion de Retiro
        '--------------------------------------------------------------------

        Try

            With mCONCEPTOS.Item("32")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'generamos el importe que resulte del calculo
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' Example: an amount of 15000 with a daily wage of 500 stores 30 days in
                        ' Cap1. A daily wage of zero makes this Double division give infinity
                        ' rather than raise an error.
                        .Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Example: 3 months become 90 days, and with a daily wage of 500 the total
                        ' is 45000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        ' When amount, months and days are all zero, neither Cap1 nor Total is
                        ' touched, so any earlier value stays.
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    End If
                End If



            End With

        Catch exc As Exception
            MessageBox.Show("p_32_GratificacionRetiro : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as p_32_GratificacionRetiro but for concept 32A. The uncaptured
    ''' path reads the Antiguedad amount, months and days of mFINIQUITO, again with 30 days per
    ''' month and Cap1 holding days.
    ''' </summary>
    Public Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        '--------------------------------------------------------------------
        '--- FUNCTION p_32A_Indemnizacion
        '--------------------------------------------------------------------
        '   Calculo de  Indemnizacion
        '--------------------------------------------------------------------

        Try

            With mCONCEPTOS.Item("32A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'generamos el importe que resulte del calculo
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is derived back as days of wage; for example, 9000 / 300 = 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        .Total = (mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        ' When all three Antiguedad fields are zero, the concept keeps whatever
                        ' Cap1 and Total it already had.
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                End If



            End With

        Catch exc As Exception
            MessageBox.Show("p_32A_Indemnizacion : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 with the daily wage capped at twice the minimum wage that
    ''' MOD_FUNCIONES.GetSalarioMinimo_ returns for this worker and period.
    ''' </summary>
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO) As Object
        '--------------------------------------------------------------------
        '--- FUNCTION p_33_PrimaAntiguedad
        '--------------------------------------------------------------------
        '   Calculo de  Prima de Antiguedad 
        '--------------------------------------------------------------------

        Try

            With mCONCEPTOS.Item("33")
                Dim msalmin As Double
                msalmin = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        'verificamos si el Sueldo del trabajador
                        'es mayor a 2 salarios mínimos
                        If mTRABAJADOR.SueldoDiario > (msalmin * 2) Then
                            ' A captured Cap1 is a number of days paid at the capped wage.
                            ' Example: a minimum of 200 and a wage of 500 give a base of 400, so
                            ' Cap1 12 yields 4800. A wage of 350 is below 400 and is used as it
                            ' is.
                            .Total = .Cap1 * (msalmin * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'verificamos si el Sueldo del trabajador
                    'es mayor a 2 salarios mínimos
                    If mTRABAJADOR.SueldoDiario > (msalmin * 2) Then
                        'generamos el importe que resulte del calculo
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' When not captured, Cap1 records the settlement's PrimaAntiguedad factor,
                        ' and the total multiplies the capped wage by that factor and by the
                        ' worker's Antiguedad. Example: a base of 400, a factor of 12 and an
                        ' Antiguedad of 5 give 24000.
                        .Total = (msalmin * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    Else
                        'generamos el importe que resulte del calculo
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        ' A wage exactly equal to twice the minimum takes this branch, which
                        ' yields the same value as the cap.
                        .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                    End If
                End If
            End With

        Catch exc As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 49Y. Captured amounts are used directly, with no wage factor. Otherwise the
    ''' total is the balance of saldo 64 when that entry exists, and is left unchanged when it does
    ''' not. mANUALES is not read.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        '--------------------------------------------------------------------
        '--- FUNCTION p_49Y_LiquidacionCajaAhorro
        '--------------------------------------------------------------------
        ' Descripcion:    Liquidacion de la Caja de ahorro
        '--------------------------------------------------------------------
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado Then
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
                    ' In ProcesarCalculoFiniquito this runs after fnAplicaSaldoSyDeducciones, so
                    ' it reads the balance as it stands once that step has run.
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 49Z only from captured values, using the first nonzero of Cap1, Cap2 or Cap3.
    ''' When the concept is not captured, nothing changes, and the balances passed in are never
    ''' read.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object

        '--------------------------------------------------------------------
        '--- FUNCTION p_49Z_LiquidacionInteresesCaja
        '--------------------------------------------------------------------
        ' Descripcion:    Liquidacion de los intereses de la Caja de ahorro
        '--------------------------------------------------------------------
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch exc As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & exc.Message)
        End Try
    End Function


#End Region


#Region "Funcion Impuestos Sobre la Renta"


    ''' <summary>
    ''' Computes the settlement income tax into IMP1, the employment credit into CRED and the net
    ''' result into 51; a negative tax is shown as a positive amount in 800. Tax and credit are
    ''' figured on the month's accumulated base, then reduced by the amounts mANUALES already holds
    ''' for the month, leaving only the difference for this run. Because it is Overridable, a
    ''' derived class can replace the whole rule.
    ''' </summary>
    Public Overridable Function d_51_ISPT_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        '------------------------------------------------------------------------------
        '--- FUNCTION d_51_ISPT_FIN_   Debido a un error de entrada se corrigo el 18/10/2013
        '-------------------------------------------------------------------------------
        ' Descripcion:    Se calcula el impuesto sobre la renta del finiquito
        '-------------------------------------------------------------------------------

        Try
            With mTRABAJADOR
                '30 Septiembre 2013
                mCONCEPTOS.Item("IMP1").Total = 0.0
                mCONCEPTOS.Item("CRED").Total = 0.0

                ' These concepts are cleared first so that totals from an earlier run cannot
                ' affect the checks below. SUBS and SUBN are not set again in this function.
                mCONCEPTOS.Item("SUBS").Total = 0.0
                mCONCEPTOS.Item("SUBN").Total = 0.0
                mCONCEPTOS.Item("800").Total = 0.0


                ' The base adds this run's PGR1 to the PGR1 already accumulated for the month, so
                ' PGR1 must be complete before this call.
                Dim BaseGravable As Double = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                'se agrego para aceptar los ajustes al impuesto en Abril 29 13
                If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    ' A nonzero PGR1 Cap1 overrides both the concept and the base, and the monthly
                    ' accumulation is then not added.
                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                    BaseGravable = mCONCEPTOS.Item("PGR1").Cap1
                End If

                ''Asignamos los Limites siempre respetando
                ''la forma de calcularlos
                Dim ObjPeriodoLimiteLibre = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseGravable)
                Dim ObjPeriodoSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseGravable)
                Dim ObjPeriodoCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseGravable)

                ' The object returned for the base supplies the lower limit, fixed quota and
                ' percentage. Example: a base of 10000, a lower limit of 8000, a rate of 20 and a
                ' quota of 500 give 2000 * 0.20 + 500 = 900.
                Dim LimInferior As Double = ObjPeriodoLimiteLibre.LimiteInferior
                Dim CuotaFija As Double = ObjPeriodoLimiteLibre.CuotaFija
                Dim PctImpuesto As Double = ObjPeriodoLimiteLibre.Excedente / 100
                Dim Impuesto As Double = (BaseGravable - LimInferior) * PctImpuesto + CuotaFija
                ' Tax already charged this month is subtracted; with 300 accumulated, IMP1 becomes
                ' 600. A captured IMP1 replaces this value before it is used below.
                mCONCEPTOS.Item("IMP1").Total = Impuesto - mANUALES.Item("IMP1").AcumuladoMensual
                If mCONCEPTOS.Item("IMP1").Capturado Then mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1

                '-----------------------------------------------------
                'se actualiza para cautivar la fraccion en créditos y subsidios al empleo Nov-2011
                Dim CreditoPerCuotaFija As Double = ObjPeriodoCredito.CuotaFija
                'se asigna el credito al empleo
                mCONCEPTOS.Item("CRED").Total = CreditoPerCuotaFija - mANUALES.Item("CRED").AcumuladoMensual
                ' CRED is worked out the same way: the fixed quota of the credit table less the
                ' month's accumulated CRED, with Cap1 overriding when captured.
                If mCONCEPTOS.Item("CRED").Capturado Then mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1

                ' Example: IMP1 600 and CRED 250 leave 350 in 51. If CRED is 700, the result is
                ' negative and 51 is set to zero. 51A is zero in both branches unless captured.
                Dim Resultado As Double = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total
                'change 18/10/2013 se modifico la asignacion del concepto principal y concepto de compensacion
                If Resultado > 0 Then
                    mCONCEPTOS.Item("51").Total = Resultado
                    mCONCEPTOS.Item("51A").Total = 0
                Else
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("51A").Total = 0
                End If

                ' Only a negative IMP1, not a negative result, moves money to 800. For example,
                ' IMP1 of -120 sets 800 to 120 and clears 51 and 51A.
                If mCONCEPTOS.Item("IMP1").Total < 0 Then
                    mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * -1
                    mCONCEPTOS.Item("51").Total = 0
                    mCONCEPTOS.Item("51A").Total = 0
                End If

                ' Captured 51 and 51A are applied last, so they take precedence over everything
                ' computed above.
                If mCONCEPTOS.Item("51").Capturado Then mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                If mCONCEPTOS.Item("51A").Capturado Then mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
            End With
        Catch ex As Exception
            ' The message includes the worker's key, and the error is not rethrown.
            MessageBox.Show("d_51_ISPT_FIN_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_ so that its errors are shown rather than
    ''' propagated. In ProcesarCalculoFiniquito it runs right after concepts 32, 32A, 32B and 33 are
    ''' filled.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '------------------------------------------------------------------------------
        '--- FUNCTION c_EXENTOS_INDEMNIZACION_   12/12/2013
        '-------------------------------------------------------------------------------

        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Runs the full settlement for one worker by calling each concept function in a fixed sequence
    ''' over the same mCONCEPTOS, mANUALES and mSALDOS objects. Order matters: day counts come
    ''' first, every perception and the totals steps come before the tax in d_51_ISPT_FIN_, and the
    ''' net and rounding steps come last. LiqPrestamos is only passed to the balance step.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mFINIQUITO As CLS_FINIQUITO,
                                          ByVal LiqPrestamos As Boolean)
        ' Unlike the individual functions, this handler rethrows after showing the message, so the
        ' caller sees the failure.
        Try
            ' Day counters run before any amount is calculated.
            c_DIAS_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DAUS_DiasAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            c_DINCAP_DiasIncapacidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_BonificacionAnual(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The overtime step adds its taxed parts to PGR1, which d_51_ISPT_FIN_ reads later.
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The settlement amounts are computed from mFINIQUITO, and the indemnity exemptions
            ' are applied only once all of them are in place.
            p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception, exempt and PGR1 totals are built before balances and tax, because the
            ' tax step reads PGR1.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'aplicacion de saldos
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The savings liquidation runs after the balance step, so saldo 64 is read once that
            ' step is done.
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            ' Income tax is calculated here, after every perception function in this sequence has
            ' run.
            d_51_ISPT_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56C_CREDITO_INFONAVIT(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_79_HorasNoLaboradas(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)


            ' Provisions are computed after all deductions.
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perceptions are totaled a second time because concept totals changed after the first
            ' pass. Deductions, payment totals and rounding then close the run.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("CLS_SYVILIA_fin.ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try
    End Sub

End Class
