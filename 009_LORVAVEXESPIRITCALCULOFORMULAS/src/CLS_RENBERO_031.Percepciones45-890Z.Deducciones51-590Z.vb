' Calculates individual payroll concepts for one worker in one period, each keyed by a code in a
' concept collection, covering vouchers, an incapacity subsidy, adjustments and income-tax
' withholding. Each method reads the current period's totals and captured values (Capturado, Cap1
' to Cap3) from mCONCEPTOS, and month-to-date accumulations from mANUALES. It then writes Total,
' Exento and Gravado back into the same collection items, so the collections are the state the
' methods share. Several methods add their amounts to PGR1 or PSGR, which d_51_ISPT_ reads as its
' taxable base, so those amounts are only taxed when those methods run first. Exceptions are
' caught and shown in a message box rather than passed to the caller.
Imports LORVAVEX.ESPIRIT
Imports System
Imports System.Data.SqlClient
Imports LorvavexConexion
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES


Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 45 for the period and splits it. The amount is either the captured Cap1 or
    ''' a formula value capped by a day-based limit. The exempt part is the smaller of that amount
    ''' and the exempt room left in the month. The exempt part is copied into 49 and EX49, and the
    ''' taxable rest is added to PSGR. Nothing is written when the resulting amount is zero or
    ''' negative.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        'A PARTIR DEL EJE 2007
        '8.3 Sin embargo, se precisa que la otorgación de vales de despensa será optativa para los patrones, ya que el artículo 5o. del Reglamento en comento establece que "Los patrones podrán otorgar a los trabajadores vales de despensa..." por lo tanto, la utilizada para alimentos no podrá ser al 100% de la remuneración, ya que los patrones quedan en posibilidades de no otorgar vales de despensa a sus trabajadores, siendo la remuneración su salario como tal.
        'De acuerdo con el párrafo anterior, no puede otorgase 100% de la remuneración en vales de despensa, ya que éstos podrían considerarse la remuneración como tal. Por este motivo, el excedente respecto del 40% de la UMA elevada al mes debe considerarse integrado al salario del trabajador.
        Try
            'Las otorgadas en despensa, en tarjetas electrónicas de servicios o vales de papel

            With mPERIODO
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR

                With mCONCEPTOS
                    Dim DiasAguinaldo As Double
                    Dim valorPeriodo As Double
                    Dim valorMesInicial As Double
                    Dim ValorMesExento As Double
                    Dim ValeDespensa As Double
                    Dim ValeDespensaExento As Double

                    'Obtener los dias considerados para Vales de despensa
                    DiasAguinaldo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    ' Net days are the period's day concepts with DAUS removed and DIASO added
                    ' back. For example, DVIG 15, DAUS 2 and DIASO 1 with the others at zero give
                    ' 14 days.
                    DiasAguinaldo = DiasAguinaldo - .Item("DAUS").Total ''0.2018
                    DiasAguinaldo = DiasAguinaldo + .Item("DIASO").Total ''0.2018

                    'MOD 2017
                    '1. CASO: MENOS DE 365 DIAS
                    '2. CASO: MAS DE 365 DIAS ANTIGÜEDAD
                    If DateTime.Compare(mTrab.FechaIngreso, mPERIODO.FechaInicial) >= 0 And DateTime.Compare(mTrab.FechaIngreso, mPERIODO.FechaFinal) <= 0 Then
                        ' When the hire date falls inside the period (both ends inclusive), the
                        ' concept-based day count is discarded and replaced by the calendar days
                        ' from the hire date to the period end, counting both ends. For example,
                        ' hiring on day 10 of a period ending on day 15 gives 6 days.
                        DiasAguinaldo = DateDiff(DateInterval.Day, mTrab.FechaIngreso, mPERIODO.FechaFinal) + 1
                    End If

                    With mANUALES
                        valorMesInicial = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                        valorMesInicial = valorMesInicial - .Item("DAUS").AcumuladoMensual ''0.2018
                        valorMesInicial = valorMesInicial + .Item("DIASO").AcumuladoMensual ''0.2018
                    End With

                    Dim DiasMes As Integer
                    Dim mAver_02 As Double
                    Dim mExento_13 As Double
                    Dim AveriguarMayor As Double


                    ' This is the number of days in the calendar month where the period starts. It
                    ' is used only to prorate the fixed monthly amounts in the S category branch.
                    DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    '------------  2017
                    ValeDespensa = CDbl(IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' On the line above, the capping rate is chosen by the string flag AplicaUma
                    ' equal to "SI". Here the exempt rate is chosen by the Boolean Exento_UMA, so
                    ' the two rates can differ. IIf evaluates both branches before choosing.
                    ValeDespensaExento = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                    ' The cap on the formula amount is the daily rate times 15 plus the DPEND
                    ' days. For example, a rate of 100 with DPEND 0 caps the amount at 1500.
                    mAver_02 = ValeDespensa * (15 + .Item("DPEND").Total)
                    ' The monthly exempt ceiling is the exempt daily rate times 30. The exempt
                    ' amount already accumulated this month under EX49 is then subtracted, and the
                    ' result is floored at zero. For example, a rate of 100 gives 3000; with 2000
                    ' already accumulated, 1000 of room is left; with 3500 accumulated, no room is
                    ' left.
                    ValorMesExento = ValeDespensaExento * 30

                    ValorMesExento = ValorMesExento - mANUALES.Item("EX49").AcumuladoMensual
                    ValorMesExento = CDbl(IIf(ValorMesExento <= 0, 0, ValorMesExento))
                    '------------  2017

                    valorPeriodo = 0
                    ' On the captured path, Cap1 is taken as is and is not limited by mAver_02;
                    ' only its exempt portion is capped. A Cap1 of zero leaves valorPeriodo at
                    ' zero, so nothing is written further down.
                    If .Item("45").Capturado Then
                        If .Item("45").Cap1 <> 0 Then
                            valorPeriodo = .Item("45").Cap1
                        Else
                            valorPeriodo = 0
                        End If
                        If valorPeriodo > ValorMesExento Then
                            AveriguarMayor = ValorMesExento
                        Else
                            AveriguarMayor = valorPeriodo
                        End If
                    Else

                        ' The formula path branches on the worker's category factor. In the S
                        ' branch, a fixed monthly amount is set only for the listed company and
                        ' type combinations; any other combination leaves the amount at zero.
                        If mTrab.CategoriaFactor.Trim = "S" Then
                            '         Ó Trabajadores de Varacruz Sociedad Pasilleros
                            If mTrab.ClaveCompania.Trim = "002" And mTrab.TipoFactor.Trim = "SPA" Then
                                valorPeriodo = 580
                            End If

                            '         Ó Trabajadores de Varacruz Sociedad No agremiada
                            If mTrab.ClaveCompania.Trim = "002" And mTrab.TipoFactor.Trim = "SNA" Then
                                valorPeriodo = 625
                            End If
                            ' The monthly amount is prorated by days: amount divided by days in
                            ' the month, times the worker's days. For example, 580 / 30 * 15 =
                            ' 290.
                            valorPeriodo = valorPeriodo / DiasMes * DiasAguinaldo
                        Else
                            ' Non-S workers get daily salary times days times the ValesDespensaCp
                            ' parameter. For example, 500 * 15 * 0.1 = 750 if the parameter is
                            ' 0.1.
                            mExento_13 = gPARAMS02.ValesDespensaCp
                            valorPeriodo = mTrab.SueldoDiario * DiasAguinaldo * mExento_13


                        End If
                        ' The cap is applied only on the formula path. With the rate 100 and DPEND
                        ' 0, a computed 2000 is cut to 1500.
                        If valorPeriodo > mAver_02 Then
                            valorPeriodo = mAver_02
                        End If

                        ' The exempt amount is the smaller of the period amount and the remaining
                        ' monthly exempt room. For example, an amount of 1500 with 1000 of room
                        ' gives 1000 exempt and 500 taxable.
                        If valorPeriodo > ValorMesExento Then
                            AveriguarMayor = ValorMesExento
                        Else
                            AveriguarMayor = valorPeriodo
                        End If

                    End If

                    ' A zero or negative amount leaves 45, 49, EX49 and PSGR untouched, so any
                    ' values they already held stay in place.
                    If valorPeriodo > 0 Then
                        .Item("45").Total = valorPeriodo
                        .Item("45").Exento = AveriguarMayor

                        ' EX49 is the concept whose monthly accumulation is subtracted from the
                        ' exempt ceiling above, so this amount lowers the room available once it
                        ' is accumulated into mANUALES.
                        .Item("49").Total = AveriguarMayor
                        ' The next statement adds the taxable remainder (Total minus Exento) to
                        ' PSGR with +=. Running this method twice for the same collection would
                        ' therefore add it twice.
                        .Item("EX49").Total = AveriguarMayor

                        'Sumar a pagos gravados sexto rengln
                        .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                    End If
                End With
            End With
        Catch exErr As Exception
            ' The message includes the worker's key so the failing worker can be identified.
            ' Execution continues with whatever values were already written.
            MessageBox.Show("p_45_VALES_DESPENSA_ " & "(" & mTRABAJADOR.Clave.Trim & "): " & exErr.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 45A from net days. The amount is the captured Cap1, or, only for periods
    ''' whose Categoria starts with "M", 10% of daily salary times days. Captured and computed
    ''' amounts alike are capped at the chosen daily rate times days, and all of it is taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' The total is reset first so that when the concept is neither captured nor in an
                ' "M" period it ends at zero rather than at a stale value. This also makes Gravado
                ' zero in that case.
                .Item("45A").Total = 0
                Dim mSa As CLS_TRABAJADORc = mTRABAJADOR : mSa.LoadKardexBasico()
                Dim DiasMes As Double
                Dim valorMesInicial As Double
                Dim mAver_02 As Double
                Dim mExento_13 As Double
                Dim valorPeriodo As Double


                'Obtener los dias del mes
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                valorPeriodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                ' Subtracting the difference DAUS minus DIASO removes DAUS and adds DIASO back.
                ' For example, 15 days with DAUS 2 and DIASO 1 give 14.
                valorPeriodo = valorPeriodo - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)

                With mANUALES
                    valorMesInicial = .Item("DVIG").AcumuladoMensual + .Item("DVAC").AcumuladoMensual + .Item("SEPD").AcumuladoMensual + .Item("DPEND").AcumuladoMensual
                    valorMesInicial = valorMesInicial - (.Item("DAUS").AcumuladoMensual + .Item("DIASO").AcumuladoMensual)
                End With

                ' The cap is the daily rate selected by AplicaUma times the net days. For example,
                ' 100 * 14 = 1400.
                mAver_02 = CDbl(IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * valorPeriodo

                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1
                ElseIf Mid(mPERIODO.Categoria, 1, 1) = "M" Then
                    ' For example, a daily salary of 400 over 14 days gives 400 * 14 * 0.1 = 560.
                    .Item("45A").Total = mTRABAJADOR.SueldoDiario * valorPeriodo * 0.1
                End If

                ' Unlike concept 45, captured amounts here are also limited by the day-based cap.
                If .Item("45A").Total > mAver_02 Then
                    .Item("45A").Total = mAver_02
                End If

                ' The whole amount is treated as taxable: Exento is forced to zero, so Gravado
                ' equals Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch exErr As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & exErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' The calculation runs only when the Subsidio_Incap parameter is nonzero. The first nonzero of
    ''' Cap1, Cap2 and Cap3 decides the total: Cap1 days are paid at 40% of daily salary, Cap2 days
    ''' at full daily salary, and Cap3 is a direct amount. If all three are zero, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                             ) As Object
        'Sbsidios por Incapacidad
        Try
            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        ' For example, a daily salary of 300 and 3 days in Cap1 give 300 * 0.4 * 3
                        ' = 360.
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If


                    ' Parameter value 1 makes the whole amount taxable and 2 makes it exempt. Any
                    ' other nonzero value computes Total but leaves Exento and Gravado as they
                    ' were.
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

        Catch exErr As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & exErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, adds it to PGR1 so that
    ''' d_51_ISPT_ taxes it, and marks it fully taxable. When all three captures are zero, whatever
    ''' Total already holds is still added to PGR1.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                             ) As Object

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

        Catch exErr As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & exErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern: the first nonzero capture becomes the total and is added to PGR1
    ''' with +=. No portion is exempted here; the whole amount is marked taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        'Objetivo: 
        'No considerar el monto del 5% sobre el salario mínimo general vigente. Y las percepciones gravables  la DIFERENCIA que resulte.
        Try
            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With

        Catch exErr As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & exErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into the total only when the concept was captured; otherwise Total is left
    ''' untouched. It does not feed PGR1 or PSGR.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                             ) As Object

        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch exErr As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & exErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' This is the deduction counterpart of p_890Z_AJUSTE_: Cap1 is copied only when captured, and
    ''' nothing else is changed.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                 ) As Object

        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch exErr As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & exErr.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes withholding 51B for eventual payments 08A, 31 (less its exempt EX31) and 31A, each
    ''' only when its Reglamento field is 86. A baseline tax is computed on monthly continuous pay.
    ''' Each eventual amount is converted to a monthly share, and the tax on baseline plus share
    ''' minus the baseline tax, divided by the share, gives a marginal rate. That rate is applied to
    ''' the full eventual amount.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                             ) As Object

        'RESOLUCIÓN DE AGOSTO 2017
        'Artículo 2.
        'Cuando se sumen las percepciones continuas y las eventuales de un trabajador en un bimestre y el total de la suma de dichas percepciones, exceda del monto del salario mínimo general del área geográfica "A" elevado a un bimestre, las retenciones por concepto del Impuesto Sobre la Renta a pagar por las percepciones eventuales del periodo, no podrán ser inferiores al 50% del pago de ISR efectuado por las percepciones continuas del mismo periodo bimestral.
        'El cálculo del 50% referido en el presente artículo, resulta de dividir el Impuesto Sobre la Renta a cargo del trabajador que corresponde a las percepciones continuas desde el periodo de pago bimestral anterior que se calcula, entre el total de percepciones continuas del mismo periodo bimestral, para determinar el promedio mensual de la proporción del Impuesto Sobre la Renta que corresponde a las percepciones continuas en el periodo bimestral, para multiplicar dicho promedio por el importe de las percepciones eventuales del periodo bimestral que se calcula. +

        'Artículo 3.
        'Cuando se sumen las percepciones continuas y las eventuales de un trabajador en un bimestre, y el total de la suma de dichas percepciones NO exceda del monto del salario mínimo general del área geográfica "A" elevado a un bimestre, las retenciones por concepto del Impuesto Sobre la Renta a pagar por las percepciones eventuales del periodo, no podrán ser inferiores al 100% del pago de ISR efectuado por las percepciones continuas del mismo periodo bimestral.
        'El cálculo señalado en el presente artículo, resulta de dividir el Impuesto Sobre la Renta a cargo del trabajador que corresponde a las percepciones continuas desde el periodo de pago bimestral anterior que se calcula, entre el total de percepciones continuas del mismo periodo bimestral, para determinar el promedio mensual de la proporción del Impuesto Sobre la Renta que corresponde a las percepciones continuas en el periodo bimestral, para multiplicar dicho promedio por el importe de las percepciones eventuales del periodo bimestral que se calcula

        Dim mIMP As New CLS_IMPUESTOS
        ' A separate tax object is needed so that the baseline ISPT held in mIMP stays intact
        ' while mIMP2 is recalculated for each eventual concept.
        Dim mIMP2 As New CLS_IMPUESTOS
        Dim mISR_Reglamento113 As New CLS_IMPUESTOS


        Try
            With mCONCEPTOS

                Dim D31 As Boolean
                Dim DiasMes As Double
                DiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim remuneraPerceContinua As Double
                Dim valorMensual As Double
                Dim valorBimestre As Double
                Dim remuPlusEventual As Double
                Dim ISRBimestre As Double
                Dim SubEmpleoBimestre As Double

                Dim Suma31RemuEventual As Double
                Dim Suma08ARemuEventual As Double
                Dim ValIsr_50 As Double
                Dim prueba31, prueba08A As Double

                ' Monthly continuous pay is daily salary times 30. For example, 400 gives 12000,
                ' and its tax becomes mIMP.ISPT, the reference every difference below is taken
                ' from.
                remuneraPerceContinua = (mTRABAJADOR.SueldoDiario * 30)

                Suma31RemuEventual = 0
                Suma08ARemuEventual = 0
                remuPlusEventual = 0

                'SUMAS RENGLONES MENSUAL +++++++++++++++++++++++++++++++++++++++++++++++++++++++
                mIMP.CalculoReglamento113SinSubsEmp_(remuneraPerceContinua)

                ' A captured 51B replaces the whole calculation, and the zero floor at the end is
                ' not applied to it.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'calculo por renglon 08A
                    If .Item("08A").Reglamento = 86 Then
                        valorMensual = .Item("08A").Total
                        ' For example, an 08A of 36500 gives 36500 / 365 * 30.4 = 3040. If the tax
                        ' on 15040 is 2200 against a baseline of 1500, the rate is 700 / 3040,
                        ' about 0.2303, and the withholding is 36500 * 0.2303, about 8405.
                        valorBimestre = (valorMensual / 365) * 30.4
                        remuPlusEventual = remuneraPerceContinua + valorBimestre
                        mIMP2.CalculoReglamento113SinSubsEmp_(remuPlusEventual)
                        ISRBimestre = mIMP2.ISPT - mIMP.ISPT
                        ' A zero share would divide by zero, so that case contributes nothing.
                        If valorBimestre <> 0 Then
                            SubEmpleoBimestre = (ISRBimestre / valorBimestre)
                            ' The 08A part is assigned with =, while 31 and 31A accumulate with
                            ' +=. All of them start at zero above, so the sum is the same.
                            Suma08ARemuEventual = valorMensual * SubEmpleoBimestre
                        Else
                            Suma08ARemuEventual = 0
                        End If
                    Else
                        Suma08ARemuEventual = 0
                    End If

                    'calculo por renglon 31 menos EX31
                    If .Item("31").Reglamento = 86 Then
                        ' Only the non-exempt part of 31 enters the calculation. For example, a 31
                        ' of 10000 with an EX31 of 3000 uses 7000.
                        valorMensual = .Item("31").Total - .Item("EX31").Total
                        valorBimestre = (valorMensual / 365) * 30.4
                        remuPlusEventual = remuneraPerceContinua + valorBimestre
                        mIMP2.CalculoReglamento113SinSubsEmp_(remuPlusEventual)
                        ISRBimestre = mIMP2.ISPT - mIMP.ISPT
                        If valorBimestre <> 0 Then
                            SubEmpleoBimestre = (ISRBimestre / valorBimestre)
                            Suma31RemuEventual += valorMensual * SubEmpleoBimestre
                        Else
                            Suma31RemuEventual += 0
                        End If
                    Else
                        Suma31RemuEventual += 0
                    End If

                    'calculo por renglon
                    If .Item("31A").Reglamento = 86 Then
                        ' 31A follows the same steps as 31 but without an exempt deduction, and
                        ' its result is added to the same running sum.
                        valorMensual = .Item("31A").Total
                        valorBimestre = (valorMensual / 365) * 30.4
                        remuPlusEventual = remuneraPerceContinua + valorBimestre
                        mIMP2.CalculoReglamento113SinSubsEmp_(remuPlusEventual)
                        ISRBimestre = mIMP2.ISPT - mIMP.ISPT
                        If valorBimestre <> 0 Then
                            SubEmpleoBimestre = (ISRBimestre / valorBimestre)
                            Suma31RemuEventual += valorMensual * SubEmpleoBimestre
                        Else
                            Suma31RemuEventual += 0
                        End If
                    Else
                        Suma31RemuEventual += 0
                    End If

                    ' The final withholding is the sum of the 31 and 31A parts plus the 08A part.
                    .Item("51B").Total = Suma31RemuEventual + Suma08ARemuEventual


                    ' Negative eventual amounts or tax differences can make the sum negative, so
                    ' it is floored at zero.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If


            End With

        Catch exErr As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & exErr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla with the same worker, period
    ''' and concepts. Its errors are caught and shown here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                             ) As Object
        Try
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch exErr As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & exErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes monthly-table income tax for the period. The base is month-to-date taxable income
    ''' (PGR1 plus PSGR); at month end it is taken in full, and on other runs it is projected to
    ''' DiasProyecta days. Tax comes from table 113 and credit from the fixed fee of table 115, each
    ''' reduced to this period's share. The net of the two goes into 51 (to withhold) or 51A
    ''' (negative), and month-end refund rules and captured overrides are applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                             ) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'SEGUN TABLAS 2017
                    Dim LiInferior As Double
                    Dim CuotaFija As Double
                    Dim Excedente As Double
                    Dim ImpCalculado As Double
                    Dim ValorMensual As Double
                    Dim DiasMesInicial As Double
                    Dim DiasMes As Double
                    Dim ImpuestoDes As Double
                    Dim LiminanteSup As Double
                    Dim ImpuestoDes2 As Double
                    Dim ValorMensual2 As Double
                    Dim ImpRetener As Double
                    Dim Operacion_01 As Double
                    Dim Operacion_02 As Double
                    Dim OperacionMen_01 As Double
                    Dim ValorImp As Double
                    Dim ValorImp2 As Double
                    Dim SubsidioCausadoMesInicial As Double
                    Dim primero As Double = 0
                    Dim segundo As Double = 0
                    Dim tercero As Double = 0
                    Dim cuarto As Double = 0
                    Dim quinto As Double = 0
                    Dim Dias_10 As Double
                    Dim Dias_11 As Double
                    Dim Dias_13 As Double
                    Dim IngMen_02 As Double
                    Dim ImpDel_01 As Double
                    Dim ImpDel_02 As Double
                    Dim ImpDel As Double
                    Dim DiasProyecta As Double

                    ' DiasProyecta comes from a global parameter here, unlike d_51_ISPT_Proyecta,
                    ' which derives it from the period's sequence numbers.
                    DiasProyecta = gPARAMS02.DiasProyecta

                    ' When there is no taxable income this period, the else branch zeroes IMP1,
                    ' SUBS and CRED instead of looking up the tables.
                    IngMen_02 = .Item("PGR1").Total + .Item("PSGR").Total

                    'Obtener los dias considerados para Aguinaldo
                    Dias_10 = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                    ' Dias_10 counts this period's days, including DIASC, with DAUS removed.
                    ' Dias_11 below is the same sum over the month's accumulations.
                    Dias_10 = Dias_10 - .Item("DAUS").Total

                    'Obtener los dias considerados para Aguinaldo
                    Dias_11 = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                    Dias_11 = Dias_11 - mANUALES.Item("DAUS").AcumuladoMensual

                    If IngMen_02 > 0 Then
                        If mPERIODO.IsMesFin = True Then
                            ' At month end the base is the whole month: the accumulated PGR1 and
                            ' PSGR plus this period's values. The base is zero when Dias_10 is not
                            ' positive.
                            ImpDel = CDbl(IIf(Dias_10 > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)) ''incapac 24/09/2014
                        Else
                            ' Off month end, the month-to-date income is turned into a daily
                            ' average and projected. For example, 6000 accumulated plus 6000 now,
                            ' over 15 + 15 days with DiasProyecta 30, gives 12000. IIf evaluates
                            ' both branches, so this division runs even when Dias_10 is not
                            ' positive.
                            ImpDel = CDbl(IIf(Dias_10 > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (Dias_10 + Dias_11) * DiasProyecta, 0)) ''incapac 24/09/2014
                        End If
                        ' A captured PGR1 replaces both the total and the tax base, so the capture
                        ' is used as the final base without accumulation or projection.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            ImpDel = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            ImpDel = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            ImpDel = .Item("PGR1").Total
                        End If

                        'FIN NEW 2016 =======================================================

                        Dim TablasIMP As CLS_TABLAS_IMPUESTOS
                        Dim TablasImp_subsEmpleo As CLS_TABLAS_IMPUESTOS
                        Dim TablasIMP_Credito As CLS_TABLAS_IMPUESTOS

                        'Obtern Impuestos para el Mes Completo
                        TablasIMP = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpDel)
                        TablasImp_subsEmpleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpDel)

                        ' The credit table is looked up with the same base as the tax table, so
                        ' both come from the same income bracket.
                        TablasIMP_Credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpDel)

                        LiInferior = TablasIMP.LimiteInferior
                        CuotaFija = TablasIMP.CuotaFija
                        ' The excess rate is held as a percentage, so dividing by 100 turns, for
                        ' example, 20 into 0.20.
                        Excedente = TablasIMP.Excedente / 100


                        ' For example, a base of 12000, a lower limit of 10000, a rate of 0.20 and
                        ' a fixed fee of 1000 give 2000 * 0.20 + 1000 = 1400.
                        ImpCalculado = ((ImpDel - LiInferior) * Excedente) + CuotaFija

                        ' At month end, tax already computed this month (accumulated IMP1) is
                        ' subtracted. Otherwise the projected tax is prorated to this period's
                        ' days, for example 1400 / 30 * 15 = 700.
                        If mPERIODO.IsMesFin Then
                            ImpCalculado -= mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            ImpCalculado = ImpCalculado / DiasProyecta * Dias_10
                        End If

                        .Item("IMP1").Total = ImpCalculado

                        ' A captured IMP1 replaces the computed tax, and that replacement feeds
                        ' the netting below.
                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        End If

                        'SUBSIDIO para el EMPLEO
                        .Item("SUBS").Total = 0

                        ' The credit uses only the fixed fee of table 115. At month end, the
                        ' accumulated CRED is subtracted and the remainder is prorated by Dias_10
                        ' over the period's Dias. Otherwise it is prorated by Dias_10 over
                        ' DiasProyecta; for example, 300 / 30 * 15 = 150.
                        CuotaFija = TablasIMP_Credito.CuotaFija

                        If mPERIODO.IsMesFin Then
                            CuotaFija = CuotaFija - mANUALES.Item("CRED").AcumuladoMensual
                            CuotaFija = CuotaFija / mPERIODO.Dias * Dias_10
                        Else
                            CuotaFija = CuotaFija / DiasProyecta * Dias_10
                        End If

                        .Item("CRED").Total = CuotaFija

                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        End If

                    Else
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If

                    ' A positive net goes to 51 and clears 51A; a negative net goes to 51A as a
                    ' negative value and clears 51. A net of exactly zero changes neither, so both
                    ' keep their previous values.
                    ImpRetener = .Item("IMP1").Total - .Item("CRED").Total

                    If ImpRetener > 0 Then
                        .Item("51").Total = ImpRetener
                        .Item("51A").Total = 0
                    ElseIf ImpRetener < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = ImpRetener
                    End If

                    ' The month-end adjustment runs only when PERC is positive. DiasTrab sums the
                    ' current and accumulated days, minus DAUS and the absolute value of DINCAP,
                    ' whichever sign DINCAP is stored with.
                    If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                        Dim DiasReales As Integer
                        DiasReales = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim DiasTrab As Double = 0
                        DiasTrab = DiasTrab + .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        DiasTrab = DiasTrab - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)) ''0.2018
                        DiasTrab = DiasTrab + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        DiasTrab = DiasTrab - (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)) ''0.2018

                        ' For workers flagged for a tax refund with a negative IMP1, concept 800
                        ' receives the positive amount. 51 is cleared, and 51A becomes minus the
                        ' credit prorated by days worked. For example, a credit of 300 with 25 of
                        ' 31 days gives about -241.94.
                        If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1

                            .Item("51").Total = 0
                            .Item("51A").Total = (.Item("CRED").Total / DiasReales * DiasTrab) * -1

                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            ' Without the refund flag, a negative tax zeroes IMP1, CRED, 51 and
                            ' 51A, so nothing is refunded.
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0

                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                    End If

                    ' Captured overrides are applied last. Because 51A is checked after 51, when
                    ' both are captured 51A wins and 51 ends at zero.
                    If .Item("51").Capturado Then

                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51A").Cap1
                    End If

                End With
            End With

        Catch exErr As Exception
            MessageBox.Show("d_51_ISR_ " & "(" & mTRABAJADOR.Clave.Trim & "): " & exErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects tax across the month's calculation runs. The remaining runs, including the current
    ''' one, give DiasProyecta, and the base is this run's PGR1 times that count plus the
    ''' accumulated PGR1. The monthly tax and credit, less what was already accumulated, are then
    ''' split evenly over the remaining runs.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                             ) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    'NEW 2016==============================================NEW 2016
                    Dim DiasProyecta As Integer

                    '1.- Obtiene la Secuencia o el No. del Cálculo del Trab

                    '2.- Obtiene la Proyección
                    DiasProyecta = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    ' The count is clamped to at least 1, both to keep the divisions below finite
                    ' and to project at least the current run when the current sequence is past
                    ' the month's count. For example, 4 runs with the current one second give 3.
                    If DiasProyecta <= 0 Then
                        DiasProyecta = 1
                    End If

                    'SEGUN TABLAS 2017
                    Dim LiInferior As Double
                    Dim CuotaFija As Double
                    Dim Excedente As Double
                    Dim ImpCalculado As Double
                    Dim SubEmpleo As Double
                    Dim SubsidioDes As Double
                    Dim CuotaFijaCred As Double
                    Dim CreditoDes As Double
                    Dim SubealEmpleoDes As Double
                    Dim ImpDel_01 As Double
                    Dim ImpRetener As Double

                    ' A captured PGR1 is used directly as the month base, without multiplying by
                    ' the remaining runs or adding the accumulation.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ImpDel_01 = .Item("PGR1").Total
                    Else
                        ' For example, 3000 this run times 3 remaining runs plus 3000 accumulated
                        ' gives a base of 12000. Only PGR1 enters this base; PSGR is not read
                        ' here.
                        ImpDel_01 = (.Item("PGR1").Total * DiasProyecta + mANUALES.Item("PGR1").AcumuladoMensual)
                    End If


                    ' The tables are used only when this run's PGR1 is positive. Otherwise IMP1,
                    ' CRED and SUBS are zeroed.
                    If .Item("PGR1").Total > 0 Then
                        Dim TablasIMP As CLS_TABLAS_IMPUESTOS
                        Dim TablasImp_subsEmpleo As CLS_TABLAS_IMPUESTOS
                        Dim TablasIMP_Credito As CLS_TABLAS_IMPUESTOS

                        'Obtern Impuestos para el Mes Completo
                        TablasIMP = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImpDel_01)

                        TablasImp_subsEmpleo = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImpDel_01)

                        TablasIMP_Credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImpDel_01)

                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            LiInferior = TablasIMP.LimiteInferior
                            CuotaFija = TablasIMP.CuotaFija
                            Excedente = TablasIMP.Excedente / 100


                            ImpCalculado = ((ImpDel_01 - LiInferior) * Excedente) + CuotaFija

                            ' The monthly tax on the projected base, less IMP1 already accumulated
                            ' this month, is what remains to be withheld over the rest of the
                            ' month.
                            .Item("IMP1").Total = ImpCalculado - mANUALES.Item("IMP1").AcumuladoMensual
                        End If
                        'CREDITO FISCAL
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            CuotaFijaCred = TablasIMP_Credito.CuotaFija
                            ' The credit is the fixed fee of table 115 less the credit already
                            ' accumulated this month.
                            .Item("CRED").Total = CuotaFijaCred - mANUALES.Item("CRED").AcumuladoMensual
                        End If


                        ' The remainder is spread evenly over the remaining runs, whether it was
                        ' computed or captured. For example, a tax of 1400 minus 350 accumulated
                        ' is 1050, divided by 3 runs gives 350 this run.
                        .Item("IMP1").Total = .Item("IMP1").Total / DiasProyecta
                        .Item("CRED").Total = .Item("CRED").Total / DiasProyecta
                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If

                    ' The netting is the same as in d_51_ISPT_: a positive net goes to 51, a
                    ' negative net goes to 51A, and zero leaves both unchanged.
                    ImpRetener = .Item("IMP1").Total - .Item("CRED").Total


                    If ImpRetener > 0 Then
                        .Item("51").Total = ImpRetener
                        .Item("51A").Total = 0
                    ElseIf ImpRetener < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = ImpRetener
                    End If

                    ' A captured 51 takes the first nonzero of Cap1, Cap2 and Cap3. If all are
                    ' zero, the computed 51 stays, but 51A is still cleared.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If

                    ' Checked after 51, so when both are captured 51A prevails and 51 is cleared.
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0
                    End If
                    'NEW 2016==============================================NEW 2016
                End With
            End With

        Catch exErr As Exception
            MessageBox.Show("d_51_ISPT_Proyecta " & "(" & mTRABAJADOR.Clave.Trim & "): " & exErr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing the Operacion string through unchanged.
    ''' Its errors are caught and shown here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String
                             ) As Object
        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch exErr As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & exErr.Message)
        End Try
    End Function

End Class
