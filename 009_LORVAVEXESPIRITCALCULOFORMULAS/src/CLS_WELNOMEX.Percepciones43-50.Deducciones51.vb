' Per-employee payroll formulas for exempt perceptions 43 to 50 and the income-tax deduction
' family 51, working on a shared concept collection keyed by code strings. Perception methods add
' their taxable part to PGR1, which the ISPT methods later read as the taxable base, so the
' perception formulas must run first. The tax methods write IMP1, SUBS, SUBN and CRED and split
' the net result between 51 (withholding) and 51A (refund). The PTU and special-period methods add
' to or wipe 51 and must run after the ISPT method that sets it. Wherever a concept carries
' captured values, the first nonzero of Cap1, Cap2 and Cap3 replaces the computed amount, and any
' exception is shown in a message box and swallowed, leaving whatever totals were already written.
Option Explicit On

Imports System.Math
Imports CLASulaProcessSystem
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports LORVAVEX.ESPIRIT.CODIGO_CONCEPTOS
Imports LORVAVEX.ESPIRIT.ClassGlobal
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_IMPUESTOS
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_REGISTRO_PATRONAL


Partial Public Class CLS_WELNOMEX


    Implements I_FORMULARIO

#Region " SECCION 4000 PERCEPCIONES EXCENTAS "

    ''' <summary>
    ''' Results go into mCONCEPTOS, not into the return value. A captured 43 takes its first nonzero
    ''' Cap and falls to 0 when all are zero. Otherwise it is the annual accumulation of 54 minus
    ''' half of 71's current total; for example, 10000 and 800 give 9600.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("43")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as p_43, applied to concept 43A. The uncaptured formula reads the same concepts 54
    ''' and 71, so 43 and 43A come out equal unless one of them is captured.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS("43A")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
  , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim _SalarioMinimo, _Vale_Despensa_Limite As Double
                        Dim _DiasVacaciones, _DiasSinSalario As Integer
                        ' _DiasVacaciones sums this period's DVIG, DVAC and DPEND totals, while
                        ' _DiasSinSalario sums the monthly accumulations of the same codes from
                        ' mANUALES. Both counts feed the day-based voucher formula further down.
                        _DiasVacaciones = CInt(.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                        _DiasSinSalario = CInt(mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual)

                        Dim _Vale_Despensa, _Vale_Despensa_Porciento As Double
                        Dim _Deducciones As Double
                        ' Monthly accumulations of 01, 05 and 20 from earlier periods, added to
                        ' this period's totals of the same codes in the percentage formula.
                        _Deducciones = mANUALES.Item("01").AcumuladoMensual + mANUALES.Item("05").AcumuladoMensual + mANUALES.Item("20").AcumuladoMensual

                        ' An employee hired inside this period has no earlier activity in the
                        ' month, so the accumulated days and amounts are dropped.
                        If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                            _DiasSinSalario = 0
                            _Deducciones = 0
                        End If

                        _SalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO))
                        ' The limit derived from the minimum wage is overwritten two lines later
                        ' by the fixed 1558, so only that constant caps the voucher.
                        _Vale_Despensa_Limite = _SalarioMinimo * 15.2
                        _Vale_Despensa_Limite = System.Math.Round(_Vale_Despensa_Limite, 0)           'Np2o se usa
                        _Vale_Despensa_Limite = 1558

                        _Vale_Despensa = 0
                        ' Vouchers are only produced at month end or when captured; in any other
                        ' period 45 ends at 0 because _Vale_Despensa stays 0.
                        If mPERIODO.IsMesFin Or mCONCEPTOS("45").Capturado Then
                            If mCONCEPTOS("45").Capturado Then
                                ' When captured, only Cap1 is honoured; Cap2 and Cap3 are ignored
                                ' here.
                                If mCONCEPTOS("45").Cap1 <> 0 Then
                                    _Vale_Despensa = mCONCEPTOS("45").Cap1
                                Else
                                    _Vale_Despensa = 0
                                End If
                            Else
                                ' Workers whose type starts with "S" get a day-based amount. With
                                ' a minimum wage of 100 and 30 days, that is 100*8/30*30 = 800.
                                If Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    _Vale_Despensa_Porciento = gPARAMS02.ValesDespensaSp
                                    _Vale_Despensa = (_SalarioMinimo * 8 / 30) * (_DiasVacaciones + _DiasSinSalario)
                                Else
                                    _Vale_Despensa_Porciento = gPARAMS02.ValesDespensaCp
                                    ' Other workers get a percentage of 01+05+20 for this period
                                    ' plus the month's earlier accumulation.
                                    _Vale_Despensa = (.Item("01").Total + .Item("05").Total + .Item("20").Total + _Deducciones) * _Vale_Despensa_Porciento
                                End If
                            End If
                        End If
                        If _Vale_Despensa > _Vale_Despensa_Limite Then
                            _Vale_Despensa = _Vale_Despensa_Limite
                        End If

                        ' Rounds to a whole number but only goes up when the fraction is strictly
                        ' above one half. So 123.6 becomes 124, while 123.5 becomes 123.
                        ' Decimal.Truncate cuts toward zero.
                        If ((_Vale_Despensa - CDbl(Decimal.Truncate(CDec(_Vale_Despensa)))) > 0.5) Then _
               _Vale_Despensa = CDbl(Decimal.Truncate(CDec(_Vale_Despensa)) + Decimal.One) _
                Else _Vale_Despensa = CDbl(Decimal.Truncate(CDec(_Vale_Despensa)))

                        .Item("45").Total = _Vale_Despensa

                        ' 45 is already capped at the limit and rounded to an integer no larger
                        ' than it, so the exempt part equals the whole voucher.
                        Dim Vale_Despensa_Exento As Double = CDbl(IIf(.Item("45").Total <= _Vale_Despensa_Limite, .Item("45").Total, _Vale_Despensa_Limite))
                        .Item("EX49").Total = Vale_Despensa_Exento
                        ' EXEN accumulates exempt amounts from several perceptions, so it is
                        ' increased here rather than assigned.
                        .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX49").Total

                        ' Only the part of 45 above the exempt amount is taxable. With the cap
                        ' above, this adds zero to PGR1.
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("45").Total - .Item("EX49").Total)                  ' 4.- Total Percepciones Gravadas del Periodo

                        ' The exempt amount is also recorded on concept 49, whose taxable part is
                        ' derived from 49's own Total.
                        .Item("49").Exento = Vale_Despensa_Exento
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function                                                                'Fecha Liberacion: DEC-2016

    ''' <summary>
    ''' A nonzero Cap1 is taken as days paid at 40% of SueldoDiario; a daily wage of 500 with Cap1 =
    ''' 3 gives 600. Cap2 is days at the full daily wage, and Cap3 is a direct amount. With no
    ''' capture, Total keeps its prior value. The whole amount is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = ((mTRABAJADOR.SueldoDiario * 0.4) * .Item("46").Cap1)
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("46").Total

                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero Cap as the amount; with no capture, Total is left as it was. The
    ''' whole total is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


#End Region

#Region " SECCION 5000 PERCEPCIONES GRAVADAS"


#Region "Seccion 51000 = ISPT"

    'Cambios el 08-sep-2016
    'Fecha de Implantacion: 26-FEB-2017
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Computes the extra tax caused by concept 31 when its rule is 86. The monthly base is
        ' SueldoDiario times the days in the month of FechaInicial. Tax is worked out on that base
        ' alone and again with 31's monthly share added. The difference divided by the monthly
        ' share gives a rate, which is applied to the whole taxable amount of 31.
        Dim impANTIGUO_Old, impNUEVO, impANTIGUO As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                'PASO 1-
                ' base de la liquidación de la Ptu
                Dim Mes As Integer = Month(mPERIODO.FechaInicial)
                Dim Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Mes)
                Dim BASE_X361_DEL_SUELDO_MENSUAL As Double  'SUMA DEL PASO 2
                ' Example: a daily wage of 300 in a 31-day month gives a base of 9300.
                BASE_X361_DEL_SUELDO_MENSUAL = mTRABAJADOR.SueldoDiario * Dias_Mes
                impANTIGUO_Old.CalculoReglamento113SinSubsEmp_(BASE_X361_DEL_SUELDO_MENSUAL)

                ' PASO 2.1.-
                'si se paga la participación de utilidades, se obtiene el ISPT contrario de la PTU menor ISPT del sueldo mensual: 
                ' En este caso no he utilizado el parámetro  gPARAMS02.PagarCalculoAnual
                Dim Sueldo_Mensual_x_sin_ptu As Double
                Dim Importe_de_la_ptu_x_pago As Double
                Dim Sueldo_Mensual_x_sin_ptu_MAS_ptu As Double
                Dim ISPT_UI_ptu As Double

                If .Item("31").Reglamento = 86 Then
                    Sueldo_Mensual_x_sin_ptu = .Item("31").Total - .Item("EX31").Total
                    ' Spreads the taxable (non-exempt) amount of 31 over a 30.4-day month: 36500 /
                    ' 365 * 30.4 = 3040.
                    Importe_de_la_ptu_x_pago = Sueldo_Mensual_x_sin_ptu / 365 * 30.4  'Sin exento
                    Sueldo_Mensual_x_sin_ptu_MAS_ptu = BASE_X361_DEL_SUELDO_MENSUAL + Importe_de_la_ptu_x_pago
                    impNUEVO.CalculoReglamento113SinSubsEmp_(Sueldo_Mensual_x_sin_ptu_MAS_ptu)

                    ISPT_UI_ptu = impNUEVO.ISPT - impANTIGUO_Old.ISPT
                    If Importe_de_la_ptu_x_pago <> 0 Then
                        ' Continuing the example, a tax difference of 304 on 3040 gives a rate of
                        ' 0.1, so the full 36500 bears 3650. The zero check keeps a 0/0 division
                        ' out of the result.
                        Dim Porcentaje As Double = ISPT_UI_ptu / Importe_de_la_ptu_x_pago
                        ISPT_UI_ptu = Sueldo_Mensual_x_sin_ptu * Porcentaje
                    Else
                        ISPT_UI_ptu = 0
                    End If
                Else
                    ISPT_UI_ptu = 0
                End If
                ' Added to the existing 51, so this must run after the ISPT method that assigns
                ' 51.
                .Item("51").Total = .Item("51").Total + ISPT_UI_ptu
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up tax and subsidy in the period's named table, and only when PGR1 is positive.
    ''' Otherwise both are 0.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Base_Gravada, Impuesto, Subsidio As Double
                    Dim isprNeto As Double
                    Base_Gravada = .Item("PGR1").Total
                    Impuesto = 0
                    Subsidio = 0

                    If Base_Gravada > 0 Then
                        Impuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, Base_Gravada)
                        Subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, Base_Gravada)
                    End If

                    .Item("IMP1").Total = Impuesto
                    .Item("CRED").Total = Subsidio

                    ' A positive net goes to 51 as withholding and a negative net goes to 51A as a
                    ' negative refund. When the net is exactly zero, neither 51 nor 51A is touched
                    ' and both keep their earlier values.
                    isprNeto = .Item("IMP1").Total - .Item("CRED").Total

                    If isprNeto > 0 Then
                        .Item("51").Total = isprNeto
                        .Item("51A").Total = 0
                    ElseIf isprNeto < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = isprNeto
                    End If

                    'Generamos Ajustes
                    If .Item("51").Capturado Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly tax from the 113Q, 114Q and 115Q tables, using PGR1 directly as the monthly income.
    ''' A nonzero PGR1 Cap replaces both the base and PGR1 itself.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    Dim _DIAS_PROYECTADO As Double = gPARAMS02.DiasProyecta				 	'Np2o ! Estatico

                    Dim Dif_Inferior, Cuota_Fija, Por_Porciento, _ConceptoA, _ConceptoB, _ISR As Double
                    Dim _SUBSIDIO_ANUAL, _SUBSIDIO_ORD, _SUBSIDIO_EX, _CREDITO_EMPLEO_MENSUAL, DifISRYSubsAEmpleo As Double

                    Dim _MENSUAL As Double = .Item("PGR1").Total

                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        _MENSUAL = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        _MENSUAL = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        _MENSUAL = .Item("PGR1").Total
                    End If

                    ' Each table row is chosen by the income. LimiteInferior, CuotaFija and
                    ' Excedente (a percentage) come from the row holding _MENSUAL.
                    Dim _ImpuestosXreglamento As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113Q(_MENSUAL)
                    Dim _AjusteXreglamento As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114Q(_MENSUAL)
                    Dim _SubsidioXreglamento As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115Q(_MENSUAL)

                    Dif_Inferior = _ImpuestosXreglamento.LimiteInferior
                    Cuota_Fija = _ImpuestosXreglamento.CuotaFija
                    Por_Porciento = _ImpuestosXreglamento.Excedente / 100

                    ' Marginal formula: (income - lower limit) * rate + fixed fee. For example,
                    ' 10000 against a lower limit of 8000 at 20% gives 400 plus the fee.
                    _ISR = (_MENSUAL - Dif_Inferior) * Por_Porciento + Cuota_Fija
                    .Item("IMP1").Total = _ISR
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    'EMPLEO
                    _ConceptoA = _AjusteXreglamento.LimiteInferior
                    _ConceptoB = _AjusteXreglamento.CuotaFija
                    _SUBSIDIO_ANUAL = _AjusteXreglamento.Excedente / 100
                    ' The subsidy reuses the tax rate times the 114Q percentage plus its fixed
                    ' fee. FactorSubcidio decides the share kept in SUBS, and SUBN receives the
                    ' remainder of the same expression.
                    _SUBSIDIO_ORD = (((_MENSUAL - _ConceptoA) * Por_Porciento * _SUBSIDIO_ANUAL) + _ConceptoB) * gPARAMS02.FactorSubcidio
                    .Item("SUBS").Total = _SUBSIDIO_ORD
                    .Item("SUBN").Total = ((_MENSUAL - _ConceptoA) * Por_Porciento * _SUBSIDIO_ANUAL) + _ConceptoB - _SUBSIDIO_ORD

                    _CREDITO_EMPLEO_MENSUAL = _SubsidioXreglamento.CuotaFija
                    .Item("CRED").Total = _CREDITO_EMPLEO_MENSUAL
                    If mCONCEPTOS("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf mCONCEPTOS("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf mCONCEPTOS("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    ' CRED ends at zero whatever was captured above, so the net below is IMP1
                    ' minus SUBS only.
                    .Item("CRED").Total = 0

                    ' Unlike the table version, a zero net is assigned here: 51 = 0 and 51A = 0.
                    DifISRYSubsAEmpleo = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                    If DifISRYSubsAEmpleo > 0 Then
                        .Item("51").Total = DifISRYSubsAEmpleo
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = DifISRYSubsAEmpleo
                    End If

                    ' A negative IMP1 (income below the row's lower limit, for instance) is moved
                    ' as a positive amount to concept 800, and both 51 and 51A are cleared.
                    If .Item("IMP1").Total < 0 Then
                        .Item("800").Total = (.Item("IMP1").Total * -1) ' _IMP1
                        .Item("51").Total = 0
                        .Item("51A").Total = 0

                    End If

                    'Generamos Ajustes
                    'RETENCION
                    If mCONCEPTOS.Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    'DEVOLUCION
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'formula original
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Projects the period's taxable income to a month, computes tax and subsidy on that
        ' figure, then prorates each result back to the days worked. _DIAS_TRABAJADOS must be
        ' nonzero for the projection to mean anything.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim _DIAS_PROYECTADO As Double = gPARAMS02.DiasProyecta       					'Np2o ! Estatico
                    ' The parameter value read just above is replaced by the fixed 30.4166.
                    _DIAS_PROYECTADO = 30.4166 '2019-02-11	.ISPR

                    Dim Dif_Inferior, Cuota_Fija, Por_Porciento, _ConceptoA, _ConceptoB, _ISR As Double
                    Dim _SUBSIDIO_ANUAL, _SUBSIDIO_ORD, _SUBSIDIO_EX, _CREDITO_EMPLEO_MENSUAL, DifISRYSubsAEmpleo As Double
                    Dim _MENSUAL As Double

                    'Verificar si el empleado cobra vacaciones
                    Dim _DIAS_TRABAJADOS As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                    '2018-10-10
                    'su formula para ISR y Subsidio usa el sueldo Gravado * gParam.diaProyecto / dias trabajados
                    _MENSUAL = (.Item("PGR1").Total / _DIAS_TRABAJADOS) * _DIAS_PROYECTADO

                    ' Example: PGR1 = 4500 over 15 days gives 300 a day, which projects to
                    ' 300*30.4166 = 9124.98 for the table lookup. A captured PGR1 is re-projected
                    ' the same way.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        _MENSUAL = (.Item("PGR1").Total / _DIAS_TRABAJADOS) * _DIAS_PROYECTADO
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        _MENSUAL = (.Item("PGR1").Total / _DIAS_TRABAJADOS) * _DIAS_PROYECTADO
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        _MENSUAL = (.Item("PGR1").Total / _DIAS_TRABAJADOS) * _DIAS_PROYECTADO
                    End If

                    Dim _ImpuestosXreglamento As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(_MENSUAL)
                    Dim _AjusteXreglamento As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(_MENSUAL)
                    Dim _SubsidioXreglamento As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(_MENSUAL)

                    Dif_Inferior = _ImpuestosXreglamento.LimiteInferior
                    Cuota_Fija = _ImpuestosXreglamento.CuotaFija
                    Por_Porciento = _ImpuestosXreglamento.Excedente / 100

                    _ISR = (_MENSUAL - Dif_Inferior) * Por_Porciento + Cuota_Fija
                    ' The monthly tax is scaled back to the period, ISR/30.4166*15 in the example;
                    ' SUBS, SUBN and CRED below are scaled by the same factor.
                    .Item("IMP1").Total = _ISR / _DIAS_PROYECTADO * _DIAS_TRABAJADOS
                    If .Item("IMP1").Capturado Then
                        If .Item("IMP1").Cap1 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        ElseIf .Item("IMP1").Cap2 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap2
                        ElseIf .Item("IMP1").Cap3 <> 0 Then
                            .Item("IMP1").Total = .Item("IMP1").Cap3
                        End If
                    End If

                    'EMPLEO
                    _ConceptoA = _AjusteXreglamento.LimiteInferior
                    _ConceptoB = _AjusteXreglamento.CuotaFija
                    _SUBSIDIO_ANUAL = _AjusteXreglamento.Excedente / 100
                    _SUBSIDIO_ORD = (((_MENSUAL - _ConceptoA) * Por_Porciento * _SUBSIDIO_ANUAL) + _ConceptoB) * gPARAMS02.FactorSubcidio
                    .Item("SUBS").Total = _SUBSIDIO_ORD / _DIAS_PROYECTADO * _DIAS_TRABAJADOS
                    .Item("SUBN").Total = (((_MENSUAL - _ConceptoA) * Por_Porciento * _SUBSIDIO_ANUAL) + _ConceptoB - _SUBSIDIO_ORD) / _DIAS_PROYECTADO * _DIAS_TRABAJADOS

                    _CREDITO_EMPLEO_MENSUAL = _SubsidioXreglamento.CuotaFija
                    .Item("CRED").Total = _CREDITO_EMPLEO_MENSUAL / _DIAS_PROYECTADO * _DIAS_TRABAJADOS
                    ' Here the captured CRED values stay in force and reduce the net.
                    If mCONCEPTOS("CRED").Cap1 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    ElseIf mCONCEPTOS("CRED").Cap2 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap2
                    ElseIf mCONCEPTOS("CRED").Cap3 <> 0 Then
                        .Item("CRED").Total = .Item("CRED").Cap3
                    End If

                    DifISRYSubsAEmpleo = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                    If DifISRYSubsAEmpleo > 0 Then
                        .Item("51").Total = DifISRYSubsAEmpleo
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = DifISRYSubsAEmpleo ' _DifISRYSubsAEmpleo
                    End If

                    'Generamos Ajustes
                    'RETENCION
                    If mCONCEPTOS.Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    'DEVOLUCION
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same PTU-style extra tax as the 31 variant, computed separately for concepts 30 and 21 when
    ''' each has rule 86. Both are measured against the same monthly base, and their sum is added to
    ''' 51.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim impANTIGUO_Old, impNUEVO As New CLS_IMPUESTOS
        Dim impONOB As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                'PASO 1-
                ' base de la liquidación de la Ptu
                Dim Mes As Integer = Month(mPERIODO.FechaInicial)
                Dim Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Mes)
                Dim BASE_X361_DEL_SUELDO_MENSUAL As Double  'SUMA DEL PASO 2
                BASE_X361_DEL_SUELDO_MENSUAL = mTRABAJADOR.SueldoDiario * Dias_Mes
                ' The base tax is computed once and reused for both comparisons; impNUEVO and
                ' impONOB keep the two totals separate.
                impANTIGUO_Old.CalculoReglamento113SinSubsEmp_(BASE_X361_DEL_SUELDO_MENSUAL)

                ' PASO 2.1.-
                'si se paga la participación de utilidades, se obtiene el ISPT contrario de la PTU menor ISPT del sueldo mensual: 
                'En este caso no he utilizado el parámetro  gPARAMS02.PagarCalculoAnual
                Dim Sueldo_Mensual_x_sin_ptu As Double
                Dim Importe_de_la_ptu_x_pago As Double
                Dim Sueldo_Mensual_x_sin_ptu_MAS_ptu As Double
                Dim ISPT_UI_ptu As Double
                Dim ISPT_UI_Onob As Double

                If .Item("30").Reglamento = 86 Then
                    Sueldo_Mensual_x_sin_ptu = .Item("30").Total - .Item("EX30").Total
                    Importe_de_la_ptu_x_pago = Sueldo_Mensual_x_sin_ptu / 365 * 30.4  'Sin exento
                    Sueldo_Mensual_x_sin_ptu_MAS_ptu = BASE_X361_DEL_SUELDO_MENSUAL + Importe_de_la_ptu_x_pago
                    impNUEVO.CalculoReglamento113SinSubsEmp_(Sueldo_Mensual_x_sin_ptu_MAS_ptu)

                    ISPT_UI_ptu = impNUEVO.ISPT - impANTIGUO_Old.ISPT
                    If Importe_de_la_ptu_x_pago <> 0 Then
                        Dim Porcentaje As Double = ISPT_UI_ptu / Importe_de_la_ptu_x_pago
                        ISPT_UI_ptu = Sueldo_Mensual_x_sin_ptu * Porcentaje
                    Else
                        ISPT_UI_ptu = 0
                    End If
                Else
                    ISPT_UI_ptu = 0
                End If


                If .Item("21").Reglamento = 86 Then
                    Sueldo_Mensual_x_sin_ptu = .Item("21").Total - .Item("EX21").Total
                    Importe_de_la_ptu_x_pago = Sueldo_Mensual_x_sin_ptu / 365 * 30.4  'Sin exento
                    Sueldo_Mensual_x_sin_ptu_MAS_ptu = BASE_X361_DEL_SUELDO_MENSUAL + Importe_de_la_ptu_x_pago
                    impONOB.CalculoReglamento113SinSubsEmp_(Sueldo_Mensual_x_sin_ptu_MAS_ptu)

                    ' Example: a tax difference of 150 on a monthly share of 1500 gives 0.1, so a
                    ' taxable amount of 18000 for 21 adds 1800.
                    ISPT_UI_Onob = impONOB.ISPT - impANTIGUO_Old.ISPT
                    If Importe_de_la_ptu_x_pago <> 0 Then
                        Dim Porcentaje As Double = ISPT_UI_Onob / Importe_de_la_ptu_x_pago
                        ISPT_UI_Onob = Sueldo_Mensual_x_sin_ptu * Porcentaje
                    Else
                        ISPT_UI_Onob = 0
                    End If
                Else
                    ISPT_UI_Onob = 0
                End If

                .Item("51").Total = .Item("51").Total + (ISPT_UI_ptu + ISPT_UI_Onob)

                ' In a period flagged IsEspecial but not IsEspecial2, all tax results are wiped,
                ' including what the ISPT method and the lines above wrote. This is why the method
                ' has to run after them.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_WELNOMEX.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional tax for 51C. The effective rate is the ISPT of the monthly salary divided by
    ''' that salary, applied to PGR3. A salary of 15000 with ISPT 1500 gives 0.1, so PGR3 = 2000
    ''' gives 200. A captured 51C takes its first nonzero Cap, or 0.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim _Isr_x_Trabajador As Double = 0
        Dim Obj As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                With .Item("51C")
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
                        Dim Mes As Integer = Month(mPERIODO.FechaInicial)
                        ' The salary is SueldoDiario times the days in the month of FechaInicial;
                        ' it must be nonzero for the rate division.
                        Dim Dias_Mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Mes)
                        Dim Percepciones_Elemento As Double = mTRABAJADOR.SueldoDiario * Dias_Mes
                        Obj.CalculoReglamento113_(Percepciones_Elemento)
                        _Isr_x_Trabajador = Obj.ISPT / Percepciones_Elemento                        'isr/sueldo del trabajador cada concepto paga es trabajador.

                        Dim DedSep As Double = mCONCEPTOS.Item("PGR3").Total * _Isr_x_Trabajador
                        ' Assigns 51C outright. d_51C_AJUSTE_CREDITO_ adds to 51C, so the order of
                        ' the two calls determines the final total.
                        .Total = DedSep
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
    , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With .Item("51D")
                    ' A captured 51D moves its Cap1 into 51B and clears itself. If
                    ' d_51B_AJUSTE_ISPT_ runs later and 51B has its own nonzero Cap, that value
                    ' replaces this one.
                    If .Capturado Then
                        mCONCEPTOS("51B").Total = .Cap1
                        .Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                ' The first nonzero Cap becomes the total; with no capture, 51B keeps whatever it
                ' held, such as the value set by d_51D_AjusteAnualIspt.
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
    ''' Charges 51C from outstanding balances when it is not captured; when it is captured, only
    ''' Cap1 counts. With no balance collection, 51C stays as it was.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Dim mSaldo As CLS_SALDOS
        Dim mRESTO As Double
        Try
            With mCONCEPTOS
                If (.Item("51C").Capturado) Then
                    If (.Item("51C").Cap1 <> 0) Then
                        .Item("51C").Total = .Item("51C").Cap1
                    Else
                        .Item("51C").Total = 0
                    End If
                Else
                    If Not mSALDOS Is Nothing Then
                        For Each mSaldo In mSALDOS
                            If mSaldo.ClaveConcepto = "51C" Then
                                ' Each matching balance charges its Descuento while enough balance
                                ' remains, otherwise the whole remaining Saldo. A balance of 1000
                                ' with a discount of 300 charges 300 and leaves 700; a balance of
                                ' 200 charges 200 and leaves 0.
                                mRESTO = mSaldo.Saldo - mSaldo.Descuento
                                ' The total accumulates across several 51C balances, but Saldo
                                ' keeps only the remainder of the last match.
                                mCONCEPTOS.Item("51C").Total += IIf(mRESTO > 0, mSaldo.Descuento, mSaldo.Saldo)
                                mCONCEPTOS.Item("51C").Saldo = IIf(mRESTO > 0, mRESTO, 0)
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
