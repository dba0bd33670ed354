' Payroll formulas for the 51-series concepts compute income tax, tax adjustments and VAT on fees
' for one worker and period. They write every result into the Total, Saldo, Exento or Gravado
' fields of entries in the concept collection passed in, and return no value. Most methods share
' one override shape: a computed Total is replaced by the first non-zero of Cap1, Cap2 and Cap3
' when a figure was captured by hand. The tax methods project a period amount to a monthly base,
' apply bracket tables or the CalculoReglamento113SinSubsEmp_ calculator, and scale the result
' back to the period. Several methods write the same concept (51B, 51C, 51D, 51E), so the value
' left is the one from whichever ran last, and 51F reads the Total of 51J. Each method catches its
' own exceptions and shows the message in a dialog, so a failure leaves earlier writes in place
' and is not raised to the caller.
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO
    '    ''' <summary>
    '    ''' Fórmula que impele calcular el ISR de un trabajador en 1.5 IMSS en base a su Salario Mínimo
    '    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        ' Hands the whole calculation to CalculaISRNominaIncisoCMixto with the same arguments;
        ' whatever that call writes into the concepts is the result, since this function returns
        ' nothing itself.
        Try

            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    '    ''' <summary>
    '    ''' Fórmula que impele calcular el ISR de un trabajador en base a su Salario Mínimo
    '    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the handler can put the worker's key into the error message.
        Dim Param_mTrabajador As CLS_TRABAJADORc = Nothing
        Try
            Param_mTrabajador = mTRABAJADOR

            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Declaración de variables
            Dim limInf113, cuotaF113, excedente113 As Double
            Dim subsidio114 As Double
            Dim limInf114, cuotaF114, excedente114 As Double
            Dim isrComplemento, subsidio115, IsrAplicable As Double
            Dim dias As Double = gPARAMS02.DiasProyecta

            ' The parameter value read on the line above is replaced by the fixed 30.4166, so both
            ' the monthly projection and the scaling back to the period use that figure.
            dias = 30.4166

            ' If this sum is zero, the Double divisions below yield Infinity or NaN instead of
            ' throwing, so the base is set to zero before the tables are read.
            Dim sueldoDiario As Double = (mLista("DNOM").Total + mLista("DPEND").Total)

            ' The PGR1 amount is divided by the DNOM+DPEND sum and multiplied by 30.4166 to get a
            ' monthly base; e.g. a sum of 15 and a PGR1 of 6,000 give 6,000/15*30.4166 ≈
            ' 12,166.64.
            Dim baseISR_PGR1 As Double = (((mLista("PGR1").Total / (sueldoDiario)) * dias))

            ' A captured PGR1 figure overwrites the PGR1 Total in the collection itself, not only
            ' the local base, and is taken without checking Capturado; the first non-zero of Cap1,
            ' Cap2, Cap3 wins.
            If mLista("PGR1").Cap1 <> 0 Then
                mLista.Item("PGR1").Total = (mLista("PGR1").Cap1)
                baseISR_PGR1 = (((mLista("PGR1").Total / (sueldoDiario)) * dias))
            ElseIf mLista("PGR1").Cap2 <> 0 Then
                mLista.Item("PGR1").Total = (mLista("PGR1").Cap2)
                baseISR_PGR1 = (((mLista("PGR1").Total / (sueldoDiario)) * dias))
            ElseIf mLista("PGR1").Cap3 <> 0 Then
                mLista.Item("PGR1").Total = (mLista("PGR1").Cap3)
                baseISR_PGR1 = (((mLista("PGR1").Total / (sueldoDiario)) * dias))
            End If

            ' This check comes after the capture branches because each branch recomputes the base
            ' with the same division.
            If sueldoDiario = 0 Then
                baseISR_PGR1 = 0
            End If

            ' All three tables are looked up with the same monthly base; only the rows they return
            ' feed the tax, the subsidy and the credit below.
            Dim TABLA113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(baseISR_PGR1)
            Dim TABLA114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(baseISR_PGR1)
            Dim TABLA115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(baseISR_PGR1)

            limInf113 = TABLA113.LimiteInferior
            cuotaF113 = TABLA113.CuotaFija
            ' Excedente is held as a percentage, so a table value of 10 becomes a rate of 0.10.
            excedente113 = TABLA113.Excedente / 100

            ' Bracket formula: (base minus lower limit) times rate plus fixed fee; e.g. base
            ' 12,166.64, limit 10,000, rate 0.10 and fee 500 give 2,166.64*0.10+500 = 716.66.
            isrComplemento = (((baseISR_PGR1) - limInf113) * excedente113) + cuotaF113


            ' The monthly tax is turned into a daily figure and multiplied back by the DNOM+DPEND
            ' sum; with the example above, 716.66/30.4166*15 ≈ 353.42.
            mLista("IMP1").Total = ((isrComplemento) / dias) * sueldoDiario


            ' A captured IMP1 replaces the computed tax before the net calculation below, so the
            ' override flows into 51 and 51A.
            If mLista("IMP1").Capturado Then
                If mLista("IMP1").Cap1 <> 0 Then
                    mLista.Item("IMP1").Total = (mLista("IMP1").Cap1)
                ElseIf mLista("IMP1").Cap2 <> 0 Then
                    mLista.Item("IMP1").Total = (mLista("IMP1").Cap2)
                ElseIf mLista("IMP1").Cap3 <> 0 Then
                    mLista.Item("IMP1").Total = (mLista("IMP1").Cap3)
                End If
            End If


            limInf114 = TABLA114.LimiteInferior
            cuotaF114 = TABLA114.CuotaFija
            excedente114 = TABLA114.Excedente / 100

            ' The table-114 amount scaled by gPARAMS02.FactorSubcidio becomes SUBS, and the same
            ' unscaled amount minus that subsidy becomes SUBN, so SUBS plus SUBN always equal the
            ' full table amount brought back to the period.
            subsidio114 = ((((baseISR_PGR1) - limInf114) * excedente113 * excedente114) + cuotaF114) * gPARAMS02.FactorSubcidio

            mLista("SUBS").Total = (subsidio114 / dias) * sueldoDiario
            mLista("SUBN").Total = (((((baseISR_PGR1) - limInf114) * excedente113 * excedente114) + cuotaF114 - subsidio114) / dias) * sueldoDiario


            ' Only the fixed fee of table 115 is used; its lower limit and rate play no part in
            ' the credit, which is scaled to the period like the other amounts.
            subsidio115 = TABLA115.CuotaFija

            mLista("CRED").Total = ((subsidio115) / dias) * sueldoDiario


            ' Unlike IMP1, a CRED capture is applied without checking Capturado.
            If mLista("CRED").Cap1 <> 0 Then
                mLista.Item("CRED").Total = (mLista("CRED").Cap1)
            ElseIf mLista("CRED").Cap2 <> 0 Then
                mLista.Item("CRED").Total = (mLista("CRED").Cap2)
            ElseIf mLista("CRED").Cap3 <> 0 Then
                mLista.Item("CRED").Total = (mLista("CRED").Cap3)
            End If

            'Fórmulas de cálculo del ISR
            IsrAplicable = mLista("IMP1").Total - (mLista("SUBS").Total + mLista("CRED").Total)

            ' A positive net amount is tax to withhold in 51; a zero or negative one goes, still
            ' negative, into 51A. E.g. IMP1 353.42, SUBS 0 and CRED 200 give 51 = 153.42; with
            ' CRED 400 instead, 51A = -46.58.
            If IsrAplicable > 0 Then
                mLista("51").Total = IsrAplicable
                mLista("51A").Total = 0
            Else
                mLista("51").Total = 0
                mLista("51A").Total = IsrAplicable
            End If


            ' Overriding 51 here does not reset 51A, so after a capture both can hold non-zero
            ' amounts.
            If mLista("51").Capturado Then
                If mLista("51").Cap1 <> 0 Then
                    mLista("51").Total = mLista("51").Cap1
                ElseIf mLista("51").Cap2 <> 0 Then
                    mLista("51").Total = mLista("51").Cap2
                ElseIf mLista("51").Cap3 <> 0 Then
                    mLista("51").Total = mLista("51").Cap3
                End If
            End If


            ' 51A takes any non-zero capture with no Capturado check, replacing the net amount set
            ' above.
            If mLista("51A").Cap1 <> 0 Then
                mLista("51A").Total = mLista("51A").Cap1
            ElseIf mLista("51A").Cap2 <> 0 Then
                mLista("51A").Total = mLista("51A").Cap2
            ElseIf mLista("51A").Cap3 <> 0 Then
                mLista("51A").Total = mLista("51A").Cap3
            End If



        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & Param_mTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '    ''' <summary>
    '    ''' Fórmula que impele calcular el ISR en base al Reglamento 113 y sin Subsidio para el Empleo (Aguinaldo y Prima Vacacional)
    '    ''' </summary>
    Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' isrSalarios86 holds the tax on salary alone and is the reference every projection below
        ' is compared against; isrProyectoOtros serves concept 21 and then concept 29 in turn.
        Dim isrSalarios86 As New CLS_IMPUESTOS
        Dim isrProyecto As New CLS_IMPUESTOS
        Dim isrProyectoOtros As New CLS_IMPUESTOS
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Aguinaldo 52D 430Z
            'Prima Vacacional 51F 420Z
            'Ptu RLISR 148 53 400Z
            Dim base420Z As Double = 0
            Dim base410Z As Double = 0
            Dim base430Z As Double = 0
            Dim número_dias30 As Integer = 30
            ' A 30-day salary is the monthly base; e.g. a daily salary of 300 gives 9,000.
            Dim nuevaSDI As Double = mTRABAJADOR.SueldoDiario * número_dias30

            isrSalarios86.CalculoReglamento113SinSubsEmp_(nuevaSDI)

            ' Only a concept flagged with Reglamento 86 gets a proportional tax, otherwise its
            ' part is zero; a captured 51B takes its Cap1 and skips the concept 30 projection.
            If (mLista("30").Reglamento = 86) Then
                If mLista("51B").Capturado Then
                    base410Z = mLista("51B").Cap1
                Else

                    ' The concept 30 amount beyond EX30 is spread over a year and projected to 30
                    ' days: 12,000 minus 3,000 is 9,000, and 9,000/365*30 ≈ 739.73.
                    Dim ImporteExento As Double = mLista("30").Total - mLista("EX30").Total
                    Dim Proyección30 As Double = ImporteExento / 365 * número_dias30

                    Dim nuevoSueldoDiario As Double = nuevaSDI + Proyección30

                    isrProyecto.CalculoReglamento113SinSubsEmp_(nuevoSueldoDiario)

                    ' The extra tax caused by the projection divided by the projected amount gives
                    ' an effective rate, which is applied to the whole amount; e.g. a difference
                    ' of 150 gives 150/739.73 ≈ 0.2028 and a base of about 1,825.
                    Dim DiferenciaISR As Double = isrProyecto.ISPT - isrSalarios86.ISPT
                    ' A zero projected amount gives a zero part instead of the NaN or Infinity
                    ' that the Double division would produce.
                    If Proyección30 <> 0 Then
                        Dim tasaCorrespondiente30 As Double = DiferenciaISR / Proyección30
                        base410Z = ImporteExento * tasaCorrespondiente30
                    Else
                        base410Z = 0
                    End If
                    ' Cancels the concept 30 part when 890Z or 590Z is captured and either has a
                    ' non-zero Cap1; the flag is tested across both concepts, so a flag on one and
                    ' an amount on the other also match.
                    If (mLista("890Z").Capturado = True Or mLista("590Z").Capturado = True) And (mLista("890Z").Cap1 <> 0 Or mLista("590Z").Cap1 <> 0) Then
                        base410Z = 0
                    End If
                End If
            Else
                base410Z = 0
            End If

            If (mLista("21").Reglamento = 86) Then

                ' Concept 21 follows the same projection and rate steps, with its amount reduced
                ' by EX21.
                Dim ImporteExento As Double = mLista("21").Total - mLista("EX21").Total
                Dim Proyección30 As Double = ImporteExento / 365 * número_dias30

                Dim nuevoSueldoDiario As Double = nuevaSDI + Proyección30

                isrProyectoOtros.CalculoReglamento113SinSubsEmp_(nuevoSueldoDiario)

                Dim DiferenciaISR As Double = isrProyectoOtros.ISPT - isrSalarios86.ISPT
                If Proyección30 <> 0 Then
                    Dim tasaCorrespondiente30 As Double = DiferenciaISR / Proyección30
                    base430Z = ImporteExento * tasaCorrespondiente30
                Else
                    base430Z = 0
                End If
            Else
                base430Z = 0
            End If

            If (mLista("29").Reglamento = 86) Then

                ' Concept 29 uses its whole Total, with no exempt part subtracted.
                Dim ImporteExento As Double = mLista("29").Total
                Dim Proyección30 As Double = ImporteExento / 365 * número_dias30

                Dim nuevoSueldoDiario As Double = nuevaSDI + Proyección30

                isrProyectoOtros.CalculoReglamento113SinSubsEmp_(nuevoSueldoDiario)

                Dim DiferenciaISR As Double = isrProyectoOtros.ISPT - isrSalarios86.ISPT
                If Proyección30 <> 0 Then
                    Dim tasaCorrespondiente30 As Double = DiferenciaISR / Proyección30
                    base420Z = ImporteExento * tasaCorrespondiente30
                Else
                    base420Z = 0
                End If

            Else
                base420Z = 0
            End If

            ' The three parts are summed into 51B unless a capture was given; a negative sum is
            ' clamped to zero.
            If mLista("51B").Capturado Then
                mLista("51B").Total = mLista("51B").Cap1
            Else
                mLista("51B").Total = base410Z + base430Z + base420Z
                If mLista("51B").Total < 0 Then
                    mLista("51B").Total = 0
                End If
            End If


            ' In periods flagged IsEspecial but not IsEspecial2, the ordinary tax results are
            ' cleared while 51B keeps its value; anything written earlier in the run to these four
            ' concepts is lost.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mLista("51A").Total = 0
                mLista("51").Total = 0
                mLista("IMP1").Total = 0
                mLista("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_SFO_028.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el ISR en base al Reglamento 79 y sin Subsidio para el Empleo (MES ANTERIOR SUBSIDIO AL EMPLEO 56C)
    '    ''' </summary>
    Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        'Declaración de variables
        Dim diasMes As Integer
        Dim salarioDiarioMes As Double
        Dim isrCorrespondiente As Double = 0
        Dim isrSalarios79 As Double
        'Crea un objeto de la CLS_IMPUESTOS para calcular el ISR del salario del mes
        Dim isrSalarios79C As New CLS_IMPUESTOS
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            'Inicialización de variables
            mCONCEPTO = mCONCEPTOS("51C")

            ' A capture takes the first non-zero of Cap1, Cap2 and Cap3; if all three are zero,
            ' 51C is set to 0 rather than left as it was.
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

            Else

                'Obtiene el número de días del mes
                diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                'Multiplica el números de días del mes por el salario diario
                salarioDiarioMes = mTRABAJADOR.SueldoDiario * diasMes
                'Calcula el ISR con el reglamento 113
                isrSalarios79C.CalculoReglamento113SinSubsEmp_(salarioDiarioMes)

                'Calcula la tasa utilizada para calcular el ISR
                isrCorrespondiente = isrSalarios79C.ISPT / salarioDiarioMes
                'Calcula el ISR del mes anterior
                isrSalarios79 = mCONCEPTOS("PGR3").Total * isrCorrespondiente

                ' The month's tax divided by the month's salary is an average rate applied to the
                ' PGR3 Total; e.g. 31 days at 300 is 9,300, a tax of 930 gives 0.10, so a PGR3 of
                ' 2,000 yields 200. A zero daily salary makes the division give NaN or Infinity,
                ' not an error. A negative result is moved as a positive amount to 800 and leaves
                ' 51C at zero.
                If isrSalarios79 < 0 Then
                    mCONCEPTOS("800").Total = isrSalarios79 * -1
                    mCONCEPTO.Total = 0
                Else
                    mCONCEPTO.Total = isrSalarios79
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured annual adjustment out of 51D: a negative Cap1 becomes a positive Total on
    ''' 890Z and a positive one goes to 590Z, e.g. a Cap1 of -500 puts 500 in 890Z.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("51D")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    If mCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mCONCEPTO.Cap1 * -1
                    ElseIf mCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mCONCEPTO.Cap1
                    End If
                End If
                ' 51D is then fully cleared, Capturado included, so a later
                ' d_51D_ISR_AJUSTE_ANUAL_ sees no capture and leaves its Total at 0; only Cap1 is
                ' read, so Cap2 and Cap3 are discarded.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies a capture to 51B without a Capturado check; when all three capture fields are zero,
    ''' the Total already set, for example by d_51x_REGLAMENTO_86_, is kept.
    ''' </summary>
    Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'Fórmulas de cálculo del ISR

            If mLista("51B").Cap1 <> 0 Then
                mLista("51B").Total = mLista("51B").Cap1
            ElseIf mLista("51B").Cap2 <> 0 Then
                mLista("51B").Total = mLista("51B").Cap2
            ElseIf mLista("51B").Cap3 <> 0 Then
                mLista("51B").Total = mLista("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el ajuste al crédito cuando se tuvo exceso en las faltas.
    '    ''' </summary>
    Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mSaldo As Double

            ' A capture uses Cap1 only; a zero Cap1 forces the Total to 0 even if Cap2 or Cap3
            ' hold a figure.
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else


                ' Without a balance collection nothing is added and 51C keeps its earlier Total.
                If mSALDOS IsNot Nothing Then

                    For Each mConceptoSaldo As CLS_SALDOS In mSALDOS
                        If mConceptoSaldo.ClaveConcepto = "51C" Then
                            ' When the balance exceeds the period's discount, the full discount is
                            ' taken and the rest carried: Saldo 500 and Descuento 200 add 200 and
                            ' leave 300. Otherwise the remaining balance is taken and Saldo
                            ' becomes 0: Saldo 150 and Descuento 200 add 150.
                            mSaldo = mConceptoSaldo.Saldo - mConceptoSaldo.Descuento

                            ' The Total accumulates over every matching balance, on top of
                            ' whatever 51C already held, while Saldo keeps only the last match's
                            ' remainder.
                            mCONCEPTOS("51C").Total += IIf((mSaldo > 0), mConceptoSaldo.Descuento, mConceptoSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf((mSaldo > 0), mSaldo, 0)
                        End If
                    Next
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Applies the first non-zero capture without a Capturado check; otherwise 51E keeps
            ' its Total, which d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ may also write.
            If mLista("51E").Cap1 <> 0 Then
                mLista("51E").Total = mLista("51E").Cap1
            ElseIf mLista("51E").Cap2 <> 0 Then
                mLista("51E").Total = mLista("51E").Cap2
            ElseIf mLista("51E").Cap3 <> 0 Then
                mLista("51E").Total = mLista("51E").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el ISR de la RLISR Art 148 antes 142
    '    ''' </summary>
    Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only Cap1 is used for a capture; with no capture, the Total set by
            ' d_51x_REGLAMENTO_86_ or d_51B_AJUSTE_ISPT_ remains. Exento and Gravado are zeroed
            ' either way, so 51B is never split into exempt and taxable parts.
            If mLista("51B").Capturado Then
                mLista("51B").Total = mLista("51B").Cap1
            End If
            mLista("51B").Exento = 0
            mLista("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try

    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el ISR de la Indemnización
    '    ''' </summary>
    Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The same capture-then-zero pattern applies to 51C, whose Total may also come from
            ' d_51xx_REGLAMENTO_79_ or d_51C_AJUSTE_CREDITO_.
            If mLista("51C").Capturado Then
                mLista("51C").Total = mLista("51C").Cap1
            End If
            mLista("51C").Exento = 0
            mLista("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try

    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el ISR del Ajuste Anual
    '    ''' </summary>
    Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' If d_51D_AjusteAnualIspt ran first, Capturado is already False here and the Total
            ' stays at the 0 it left.
            If mLista("51D").Capturado Then
                mLista("51D").Total = mLista("51D").Cap1
            End If
            mLista("51D").Exento = 0
            mLista("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try

    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el AJUSTE MES ANT SUBS EMPLEO
    '    ''' </summary>
    Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Only Cap1 is taken, whereas d_51E_ComplementoSubsidioEmpleo falls back to Cap2 and
            ' Cap3.
            If mLista("51E").Capturado Then
                mLista("51E").Total = mLista("51E").Cap1
            End If
            mLista("51E").Exento = 0
            mLista("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try

    End Function


    '    ''' <summary>
    '    ''' Fórmula que impele calcular el Isr por pagos de Honorarios
    '    ''' </summary>
    Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Ten percent of the fee amount in 01A, with no capture override: 01A of 10,000 gives
            ' 1,000.
            Dim mIsr As Double = mLista("01A").Total * 0.1
            mLista("51G").Total = mIsr

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el Isr por Retención por Honorarios Asimilables
    '    ''' </summary>
    Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' With no capture the 51H Total is left as found; Exento and Gravado are cleared
            ' regardless.
            If mLista("51H").Capturado Then
                mLista("51H").Total = mLista("51H").Cap1
            End If
            mLista("51H").Exento = 0
            mLista("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try

    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el Ajuste Mensual Subsidio Empleo
    '    ''' </summary>
    Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' With no capture the 51I Total is left as found; Exento and Gravado are cleared
            ' regardless.
            If mLista("51I").Capturado Then
                mLista("51I").Total = mLista("51I").Cap1
            End If
            mLista("51I").Exento = 0
            mLista("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try

    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el IVA Causado por HOnorarios
    '    ''' </summary>
    Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mLista("51J").Capturado Then
                mLista("51J").Total = mLista("51J").Cap1
            Else
                ' Sixteen percent of 01A, stored as a negative amount: 10,000 gives -1,600.
                mLista("51J").Total = mLista("01A").Total * 0.16 * -1
            End If
            mLista("51J").Exento = 0
            mLista("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    '    ''' <summary>
    '    ''' Fórmula que impele calcular el IVA Retenido
    '    ''' </summary>
    Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mLista As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mLista("51F").Capturado Then
                mLista("51F").Total = mLista("51F").Cap1
            Else
                ' Two thirds of the 51J Total with its sign flipped, so -1,600 gives 1,066.67; 51J
                ' is read as it stands, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first for this
                ' to use the current figure.
                mLista("51F").Total = (mLista("51J").Total / 3 * 2) * -1
            End If
            mLista("51F").Exento = 0
            mLista("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function

End Class
