Imports System.Object
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES

''' <summary>
''' Clase para implementar las formulas alternas a la normal
''' </summary>
''' <remarks></remarks>
Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO
    ''' <summary>
    ''' The projection is delegated to CalculaISRNominaIncisoCMixto. As in every formula here,
    ''' an error is shown in a message box instead of being raised, and the function returns
    ''' Nothing.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String) As Object
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CALCULA REGLAMENTO 86
    ''' Para los conceptos 30 y 21 con reglamento 86:
    '''     proporcional = (Total - Exento) * (ISR(sueldo 30 dias + (Total - Exento) / 365 * 30) - ISR(sueldo 30 dias)) / ((Total - Exento) / 365 * 30)
    ''' 51B = proporcional 30 + proporcional 21
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim impuesto1 As New CLS_IMPUESTOS
        Dim impuesto2 As New CLS_IMPUESTOS
        Dim impuesto3 As New CLS_IMPUESTOS

        Dim cr86 As Double
        Dim cr86_30SUELDO As Double
        Dim cr86_30 As Double
        Dim cr86_30DIAS As Double
        Dim cr86_30PROPOXIMADO As Double
        Dim cr86_30DiferenciaImpuestos As Double
        Dim cr86_30TasaImpuestos As Double
        Dim cr86_30Proporcional As Double

        Dim cr86_21SUELDO As Double
        Dim cr86_21 As Double
        Dim cr86_21DIAS As Double
        Dim cr86_21PROPOXIMADO As Double
        Dim cr86_21DiferenciaImpuestos As Double
        Dim cr86_21TasaImpuestos As Double
        Dim cr86_21Proporcional As Double

        Dim dias As Integer
        Try
            With mCONCEPTOS
                dias = 30
                ' The base always uses 30 days, whatever the month. The first ISR, on this
                ' base alone, is shared by both concepts as the reference tax.
                cr86_30SUELDO = (mTRABAJADOR.SueldoDiario * dias)
                'Primer ISR Calculado
                impuesto1.CalculoReglamento113SinSubsEmp_(cr86_30SUELDO)

                ' When 51B is captured, its Cap1 replaces only the concept 30 share. The
                ' concept 21 share is still computed and added at the end.
                If .Item("30").Reglamento = 86 Then
                    If .Item("51B").Capturado Then
                        cr86_30Proporcional = .Item("51B").Cap1
                    Else
                        cr86_30 = (.Item("30").Total - .Item("EX30").Total)
                        ' The taxable annual amount is turned into a 30-day equivalent. For
                        ' example, 3650 taxable gives 300. If ISR on base + 300 exceeds ISR on
                        ' the base by 30, the rate is 0.1 and the share is 3650 * 0.1 = 365.
                        cr86_30DIAS = (cr86_30 / 365) * dias

                        'Suelo + Prima
                        cr86_30PROPOXIMADO = cr86_30SUELDO + cr86_30DIAS

                        'Segundo ISR Calculado
                        impuesto2.CalculoReglamento113SinSubsEmp_(cr86_30PROPOXIMADO)

                        cr86_30DiferenciaImpuestos = impuesto2.ISPT - impuesto1.ISPT
                        ' Prevents dividing by zero when the total equals the exempt amount. A
                        ' negative difference, with exempt above total, still divides.
                        If cr86_30DIAS <> 0 Then
                            cr86_30TasaImpuestos = (cr86_30DiferenciaImpuestos / cr86_30DIAS)
                            cr86_30Proporcional = (cr86_30 * cr86_30TasaImpuestos)
                        Else
                            cr86_30Proporcional = 0
                        End If

                        ' When 890Z or 590Z is captured with a nonzero Cap1, the concept 30
                        ' share is zeroed even though it was just computed. This check reads
                        ' Cap1, not Total, so totals written into 890Z or 590Z by
                        ' d_51D_AjusteAnualIspt do not trigger it.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            cr86_30Proporcional = 0
                        End If

                    End If
                Else
                    cr86_30Proporcional = 0
                End If

                ' Concept 21 reuses the concept 30 base salary and the first ISR. Unlike
                ' concept 30, it ignores any 51B capture and the 890Z/590Z check.
                If .Item("21").Reglamento = 86 Then
                    cr86_21 = (.Item("21").Total - .Item("EX21").Total)
                    cr86_21DIAS = (cr86_21 / 365) * dias

                    'Suelo + Prima
                    cr86_21PROPOXIMADO = cr86_30SUELDO + cr86_21DIAS

                    'Segundo ISR Calculado
                    impuesto3.CalculoReglamento113SinSubsEmp_(cr86_21PROPOXIMADO)

                    cr86_21DiferenciaImpuestos = impuesto3.ISPT - impuesto1.ISPT
                    If cr86_21DIAS <> 0 Then
                        cr86_21TasaImpuestos = (cr86_21DiferenciaImpuestos / cr86_21DIAS)
                        cr86_21Proporcional = (cr86_21 * cr86_21TasaImpuestos)
                    Else
                        cr86_21Proporcional = 0
                    End If
                Else
                    cr86_21Proporcional = 0
                End If
                .Item("51B").Total = cr86_30Proporcional + cr86_21Proporcional
                ' Only special periods that are not also special2 zero 51A, 51, IMP1 and CRED.
                ' 51B keeps the amount just computed.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If


            End With


        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' CALCULA REGLAMENTO 79
    ''' Formula:  51C = PGR3 * (ISR del sueldo mensual / sueldo mensual)
    ''' El sueldo mensual es el sueldo diario por los dias del mes de inicio del periodo.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The month length comes from the period start date, so a leap-year February
                ' gives 29 days and a 31-day month gives 31.
                Dim dias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim sueldoMensual As Double = mTRABAJADOR.SueldoDiario * dias
                Dim potc As New CLS_IMPUESTOS
                potc.CalculoReglamento113_(sueldoMensual)
                ' With SueldoDiario at zero, the Double division gives NaN instead of
                ' throwing. That NaN would then be carried into 51C.
                Dim porcentajeISR As Double = potc.ISPT / sueldoMensual
                ' For example, PGR3 10000 with ISPT 1500 on a monthly salary of 15000 gives a
                ' rate of 0.1 and 51C of 1000.
                Dim mount As Double = .Item("PGR3").Total * porcentajeISR

                .Item("51C").Total = mount

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ajuste anual de ISPT
    '''     Si 51D esta capturado:
    '''         51D.Cap1 negativo -> 890Z.Total = 51D.Cap1 * -1
    '''         51D.Cap1 positivo -> 590Z.Total = 51D.Cap1
    '''     y el concepto 51D queda limpio y sin capturar.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto51d As CLS_CONCEPTO = mCONCEPTOS.Item("51D")
            If concepto51d.Capturado Then
                If concepto51d.Cap1 <> 0 Then
                    ' A negative capture goes to 890Z as a positive amount, and a positive
                    ' capture goes to 590Z. A captured zero writes neither, but still clears
                    ' 51D.
                    If concepto51d.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = concepto51d.Cap1 * -1
                    ElseIf concepto51d.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = concepto51d.Cap1
                    End If
                End If
                ' Once cleared, 51D is no longer captured, so running this formula again
                ' writes nothing to 890Z or 590Z. Their totals keep whatever they already
                ' held.
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ajuste de ISPT (51B)
    '''     51B.Total = primer valor distinto de cero entre 51B.Cap1, 51B.Cap2 y 51B.Cap3
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. If all three
                ' are zero, 51B.Total keeps whatever it already held.
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ajuste de credito (51C)
    '''     Si 51C esta capturado: 51C.Total = 51C.Cap1
    '''     Si no, se aplica el saldo del concepto 51C: se descuenta el descuento o el saldo restante
    '''     y se deja el saldo pendiente en 51C.Saldo.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                ' A captured 51C with Cap1 at zero gives a total of zero, and the balances are
                ' not read.
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                If Not mSALDOS Is Nothing Then
                    For Each item As CLS_SALDOS In mSALDOS
                        If item.ClaveConcepto = "51C" Then
                            ' The charge is the installment while the balance exceeds it, and
                            ' otherwise whatever balance is left. Balance 1000 with
                            ' installment 250 charges 250 and leaves 750. Balance 300 with
                            ' installment 500 charges 300 and leaves 0.
                            Dim resto As Double = item.Saldo - item.Descuento
                            ' The += adds to the total's prior value and sums every 51C
                            ' balance row. Saldo, by contrast, ends with only the last
                            ' matching row's remainder.
                            mCONCEPTOS.Item("51C").Total += IIf(resto > 0, item.Descuento, item.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(resto > 0, resto, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' IMSS (52)
    '''     Si 52 esta capturado se toma el valor capturado.
    '''     Si hubo movimiento en el periodo se calcula la cuota con el salario anterior por los dias antes del movimiento
    '''     y con el salario integrado actual por los dias del movimiento.
    '''     Si no, se calcula con el salario integrado actual.
    '''     Si el salario integrado es menor al salario minimo * 1.0452 el 52 queda en cero.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim tt As CLS_TRABAJADORc = mTRABAJADOR
                Dim pp As CLS_PERIODO = mPERIODO
                Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                ' uma and salariomin both resolve to the UMA or the minimum wage depending on
                ' AplicaUma. Only uma feeds the quotas.
                Dim uma As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim salariomin As Double = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim tasacp As Double
                Dim tasapd As Double
                Dim tasacr As Double
                Dim tasaCV As Double
                Dim tasaIV As Double
                Dim topeCV As Integer
                Dim topeIV As Integer
                Dim dias As Double

                ' The day count depends on whether concept 50 is captured. If it is, days
                ' worked minus DVAC and DPXP days are used; if not, the DVIG total is used.
                dias = If(.Item("50").Capturado, mTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total), .Item("DVIG").Total)

                ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. If all three
                ' are zero, the quota is zero.
                If .Item("52").Capturado Then

                    If .Item("52").Cap1 <> 0 Then
                        .Item("52").Total = .Item("52").Cap1
                    ElseIf .Item("52").Cap2 <> 0 Then
                        .Item("52").Total = .Item("52").Cap2
                    ElseIf .Item("52").Cap3 <> 0 Then
                        .Item("52").Total = .Item("52").Cap3
                    Else
                        .Item("52").Total = 0
                    End If

                ElseIf mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then

                    Dim diasmov As Double
                    Dim diasact As Double

                    ' Splits the days at the movement. diasmov days are charged at the
                    ' previous integrated salary and DiasMovimiento days at the current one.
                    ' Only the first half adds DAUS days to the first three quotas, so absences
                    ' count once.
                    diasmov = dias - mTRABAJADOR.DiasMovimiento
                    diasact = mTRABAJADOR.DiasMovimiento

                    Dim primadominical As Double = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                    Dim valesdespensa As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                    Dim salarioantesdelmov As Double = mTRABAJADOR.SalarioIntegradoAnterior
                    ' The rate row is the latest one with FECHA up to the period's final date.
                    ' If no row matches, the rates keep their previous
                    ' values: zero in the first segment, and the first segment's values in the
                    ' second.
                    Dim drDato() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If drDato.Length > 0 Then
                        Dim drHayTasa As DataRow = drDato(0)
                        tasacp = IIf(Not IsDBNull(drHayTasa.Item("cpt")), drHayTasa.Item("cpt"), 0)
                        tasapd = IIf(Not IsDBNull(drHayTasa.Item("pdt")), drHayTasa.Item("pdt"), 0)
                        tasacr = IIf(Not IsDBNull(drHayTasa.Item("crpt")), drHayTasa.Item("crpt"), 0)
                        tasaIV = IIf(Not IsDBNull(drHayTasa.Item("ivt")), drHayTasa.Item("ivt"), 0)
                        tasaCV = IIf(Not IsDBNull(drHayTasa.Item("cvt")), drHayTasa.Item("cvt"), 0)
                        topeCV = IIf(Not IsDBNull(drHayTasa.Item("cvst")), drHayTasa.Item("cvst"), 0)
                        topeIV = IIf(Not IsDBNull(drHayTasa.Item("ivst")), drHayTasa.Item("ivst"), 0)
                    End If

                    Dim vcp As Double
                    Dim vpd As Double
                    Dim vcr As Double
                    Dim viv As Double
                    Dim vcv As Double

                    ' Integer conversion rounds the Double day counts to the nearest whole
                    ' number, with halves going to the even one. So 2.5 days becomes 2 and 3.5
                    ' becomes 4. The DAUS and DINCAP totals are rounded the same way.
                    Dim di As Integer = diasmov
                    Dim da As Integer = .Item("DAUS").Total
                    Dim di2 As Integer = .Item("DINCAP").Total


                    'CUOTA PATRONAL
                    vcp = (salarioantesdelmov - (uma * 3)) * (tasacp / 100) * (di + da)
                    If vcp < 0 Then vcp = 0
                    'PRESTACIONES EN DINERO
                    vpd = salarioantesdelmov * (tasapd / 100) * (di + da)
                    'CORRECCION POR RIESGO
                    vcr = salarioantesdelmov * (tasacr / 100) * (di + da)
                    'INVALIDEZ VIDA
                    viv = If(mTRABAJADOR.SalarioIntegradoAnterior >= (topeIV * uma), uma * topeIV * (tasaIV / 100) * di, mTRABAJADOR.SalarioIntegradoAnterior * (tasaIV / 100) * di)
                    'CESANTIA Y VEJEZ
                    vcv = If(mTRABAJADOR.SalarioIntegradoAnterior >= (topeCV * uma), uma * topeCV * (tasaCV / 100) * di, mTRABAJADOR.SalarioIntegradoAnterior * (tasaCV / 100) * di)

                    If vcp < 0 Then vcp = 0

                    'VALOR TOTAL
                    Dim vtm As Double = vcp + vpd + vcr + viv + vcv

                    primadominical = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                    valesdespensa = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                    Dim salariodespuesdelmov As Double = mTRABAJADOR.SueldoIntegrado

                    drDato = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If drDato.Length > 0 Then
                        Dim drHayTasa As DataRow = drDato(0)
                        tasacp = IIf(Not IsDBNull(drHayTasa.Item("cpt")), drHayTasa.Item("cpt"), 0)
                        tasapd = IIf(Not IsDBNull(drHayTasa.Item("pdt")), drHayTasa.Item("pdt"), 0)
                        tasacr = IIf(Not IsDBNull(drHayTasa.Item("crpt")), drHayTasa.Item("crpt"), 0)
                        tasaIV = IIf(Not IsDBNull(drHayTasa.Item("ivt")), drHayTasa.Item("ivt"), 0)
                        tasaCV = IIf(Not IsDBNull(drHayTasa.Item("cvt")), drHayTasa.Item("cvt"), 0)
                        topeCV = IIf(Not IsDBNull(drHayTasa.Item("cvst")), drHayTasa.Item("cvst"), 0)
                        topeIV = IIf(Not IsDBNull(drHayTasa.Item("ivst")), drHayTasa.Item("ivst"), 0)
                    End If

                    di = diasact
                    da = 0
                    di2 = .Item("DINCAP").Total

                    'CUOTA PATRONAL
                    vcp = (salariodespuesdelmov - (uma * 3)) * (tasacp / 100) * (di + da)
                    If vcp < 0 Then vcp = 0
                    'PRESTACIONES EN DINERO
                    vpd = salariodespuesdelmov * (tasapd / 100) * (di + da)
                    'CORRECCION POR RIESGO
                    vcr = salariodespuesdelmov * (tasacr / 100) * (di + da)
                    'INVALIDEZ VIDA
                    viv = If(mTRABAJADOR.SueldoIntegrado >= (topeIV * uma), uma * topeIV * (tasaIV / 100) * di, mTRABAJADOR.SueldoIntegrado * (tasaIV / 100) * di)
                    'CESANTIA Y VEJEZ
                    vcv = If(mTRABAJADOR.SueldoIntegrado >= (topeCV * uma), uma * topeCV * (tasaCV / 100) * di, mTRABAJADOR.SueldoIntegrado * (tasaCV / 100) * di)
                    If vcp < 0 Then vcp = 0
                    'VALOR TOTAL
                    Dim vtm2 As Double = vcp + vpd + vcr + viv + vcv


                    .Item("52A").Total = 0
                    ' The two segments add up to the quota. 52A is zeroed in both computed
                    ' branches, but the captured branch leaves 52A untouched.
                    .Item("52").Total = vtm + vtm2

                Else
                    Dim primadominical As Double = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                    Dim valesdespensa As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados

                    Dim salariodespuesdelmov As Double = mTRABAJADOR.SueldoIntegrado

                    Dim drDato() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If drDato.Length > 0 Then
                        Dim drHayTasa As DataRow = drDato(0)
                        tasacp = IIf(Not IsDBNull(drHayTasa.Item("cpt")), drHayTasa.Item("cpt"), 0)
                        tasapd = IIf(Not IsDBNull(drHayTasa.Item("pdt")), drHayTasa.Item("pdt"), 0)
                        tasacr = IIf(Not IsDBNull(drHayTasa.Item("crpt")), drHayTasa.Item("crpt"), 0)
                        tasaIV = IIf(Not IsDBNull(drHayTasa.Item("ivt")), drHayTasa.Item("ivt"), 0)
                        tasaCV = IIf(Not IsDBNull(drHayTasa.Item("cvt")), drHayTasa.Item("cvt"), 0)
                        topeCV = IIf(Not IsDBNull(drHayTasa.Item("cvst")), drHayTasa.Item("cvst"), 0)
                        topeIV = IIf(Not IsDBNull(drHayTasa.Item("ivst")), drHayTasa.Item("ivst"), 0)
                    End If

                    ' Adds DPEND and DVAC back onto dias. When 50 is captured this gives
                    ' DiasTrabajados - DPXP + DPEND. For example, 15 worked, 3 DPXP and 1
                    ' DPEND give 13.
                    Dim di As Integer = dias + .Item("DPEND").Total + .Item("DVAC").Total
                    Dim da As Integer = .Item("DAUS").Total
                    Dim di2 As Integer = .Item("DINCAP").Total

                    'CUOTA PATRONAL
                    Dim vcp As Double = (salariodespuesdelmov - (uma * 3)) * (tasacp / 100) * (di + da)
                    If vcp < 0 Then vcp = 0
                    'PRESTACIONES EN DINERO
                    Dim vpd As Double = salariodespuesdelmov * (tasapd / 100) * (di + da)
                    'CORRECCION POR RIESGO
                    Dim vcr As Double = salariodespuesdelmov * (tasacr / 100) * (di + da)
                    'INVALIDEZ VIDA
                    Dim viv As Double = If(mTRABAJADOR.SueldoIntegrado >= (topeIV * uma), uma * topeIV * (tasaIV / 100) * di, mTRABAJADOR.SueldoIntegrado * (tasaIV / 100) * di)
                    'CESANTIA Y VEJEZ
                    Dim vcv As Double = If(mTRABAJADOR.SueldoIntegrado >= (topeCV * uma), uma * topeCV * (tasaCV / 100) * di, mTRABAJADOR.SueldoIntegrado * (tasaCV / 100) * di)
                    If vcp < 0 Then vcp = 0
                    'VALOR TOTAL
                    .Item("52").Total = vcp + vpd + vcr + viv + vcv
                    .Item("52A").Total = 0
                End If

                ' This runs after every branch, including the captured one. An integrated
                ' salary below SalarioMinimoDf * 1.0452 zeroes 52 and 52A even when 52 was
                ' captured. The factor always uses SalarioMinimoDf, whatever AplicaUma says.
                ' With a minimum of 200 the threshold is 209.04.
                If mTRABAJADOR.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    .Item("52").Total = 0
                    .Item("52A").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' VALES DE DESPENSA
    '''     Si 53 esta capturado y 53.Cap1 es distinto de cero: 53.Total = 53.Cap1 y 45.Total = 53.Cap1
    '''     Si no esta capturado: 53.Total = 45.Total
    ''' </summary>
    ''' <remarks></remarks>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("53").Capturado Then
                    ' A captured zero changes neither total. A nonzero capture also overwrites
                    ' 45, so later readers of 45 see the captured amount.
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    ' When 53 is not captured, it mirrors whatever 45 holds at this point.
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' FONDO DE AHORRO
    '''     Si 54 esta capturado y 54.Cap1 es distinto de cero: 54.Total = 54A.Total = 54.Cap1
    '''     Si no esta capturado: 54.Total = 54A.Total = 42.Total
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' A captured zero leaves both 54 and 54A unchanged. When 54 is not
                    ' captured, both copy 42.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    '''<summary>
    ''' 54B DEVOLUCION FONDO DE AHORRO
    '''     Si 54B esta capturado: 54B.Total = 54B.Cap1
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' When 54B is not captured, its total is left as it was.
            If mCONCEPTOS.Item("54B").Capturado Then
                If mCONCEPTOS.Item("54B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54B").Total = mCONCEPTOS.Item("54B").Cap1
                Else
                    mCONCEPTOS.Item("54B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 54C FONDO DE AHORRO EN DICIEMBRE
    '''     Si 54C esta capturado: 54C.Total = 54C.Cap1
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' When 54C is not captured, its total is left as it was.
            If mCONCEPTOS.Item("54C").Capturado Then
                If mCONCEPTOS.Item("54C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54C").Total = mCONCEPTOS.Item("54C").Cap1
                Else
                    mCONCEPTOS.Item("54C").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PENSION ALIMENTICIA.
    ''' OPERACION:  si 55 esta capturado 55.Total = 55.Cap1
    '''             si no, 55.Total se calcula con la pension alimenticia del trabajador
    '''             a partir de PERC, 51, 51A, 52 y NOGR.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    ' A captured 55 takes Cap1 even when it is zero.
                    .Item("55").Total = .Item("55").Cap1
                Else
                    'Calcula la pension alimenticia aplicable al trabajador
                    mTRABAJADOR.LoadKardexBasico()
                    ' This reads the current totals of PERC, 51, 51A, 52 and NOGR. Those
                    ' concepts must already be calculated for the period, or earlier values
                    ' will be used.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, _
                                                               .Item("52").Total, 0, 0, 0, 0, 0, 0, _
                                                               .Item("NOGR").Total)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

End Class
