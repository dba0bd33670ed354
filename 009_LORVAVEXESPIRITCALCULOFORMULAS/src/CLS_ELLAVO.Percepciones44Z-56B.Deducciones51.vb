' Payroll formulas for a partial class, covering one income-side block of concepts and the tax
' deductions computed from it. Every function reads and writes Total, Exento and Gravado on
' entries of a shared concept collection keyed by code. The income functions add their taxable
' part into "PGR1", which the tax functions later read as their base, so the income formulas must
' run before any "51" tax function in the same pass. Wherever a concept is captured, a nonzero
' Cap1, Cap2 or Cap3 replaces the computed value, and the first nonzero one in that order wins.
' Each function returns Nothing and shows any exception in a message box, which leaves whatever
' writes had already happened in place.
Option Explicit On

Imports System.Data.SqlClient
Imports LORVAVEX.MOD_GLOBAL
Imports LORVAVEX.MOD_FUNCIONES
Imports LORVAVEX.MOD_PUBLICAS
Imports LORVAVEX.ESPIRIT
Imports ESPIRIT.MOD_GLOBAL
Imports ESPIRIT.CLASES
Imports LORVAVEX.CLASES
Imports System.Math
Imports MOD_FUNCIONES_REPORTES

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO


#Region "LIQUIDACION"

    ''' <summary>
    ''' Builds 44Z as the sum of 44, 44A and 28, or takes a captured value instead, and then zeroes
    ''' those three sources so the amount is carried only once. It adds nothing to PGR1 or EXEN, so
    ''' 44Z never enters the taxable base from here. It must run after 44, 44A and 28 have their
    ''' Totals for the current pass.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        '************************************************************************************
        '* ESTE ES EL CONCEPTO TOTAL DE LA LIQUIDACIÓN
        '************************************************************************************
        Try
            Dim mColl = mCONCEPTOS

            ' When 44Z is captured but all three Cap fields are zero, Total is not written and
            ' keeps its previous value.
            If mColl.Item("44Z").Capturado Then
                If mColl.Item("44Z").Cap1 <> 0 Then
                    mColl.Item("44Z").Total = mColl.Item("44Z").Cap1
                ElseIf mColl.Item("44Z").Cap2 <> 0 Then
                    mColl.Item("44Z").Total = mColl.Item("44Z").Cap2
                ElseIf mColl.Item("44Z").Cap3 <> 0 Then
                    mColl.Item("44Z").Total = mColl.Item("44Z").Cap3
                End If
            Else
                ' Example: 44 = 1000, 44A = 200 and 28 = 50 give 44Z = 1250.
                mColl.Item("44Z").Total = mColl.Item("44").Total + _
                                          mColl.Item("44A").Total + _
                                          mColl.Item("28").Total

            End If

            'Los dejo en Cero esos conceptos
            mColl.Item("44").Total = 0
            ' The sources are zeroed after they are summed. If the function runs a second time in
            ' the same pass on a non-captured 44Z, the sum comes out 0 and the first result is
            ' lost.
            mColl.Item("44A").Total = 0
            mColl.Item("28").Total = 0

            ' 44Z carries no exempt/taxable split.
            mColl.Item("44Z").Exento = 0
            mColl.Item("44Z").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    '************************************************************************************
    '* VALES DESPENSA
    '************************************************************************************
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Declared outside the Try so the Catch message can include the worker's Clave.
        Dim mTR As CLS_TRABAJADORc
        Try

            mTR = mTRABAJADOR

            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mColl = mCONCEPTOS

            ' Paid days are the DVIG, DVAC and 02 Totals. Assigning their Double sum to an Integer
            ' rounds it to a whole number, and a .5 goes to the nearest even integer.
            Dim mDias As Integer = mColl.Item("DVIG").Total + mColl.Item("DVAC").Total + mColl.Item("02").Total

            'Primero Calculo el Límite
            Dim mSub As Double = CDbl(GetSalarioMinimo_(mTR, mPER)) * 15

            ' The ceiling is 15 times the minimum wage, rounded to whole units before it is
            ' prorated.
            mSub = Round(mSub, 0)

            ' The ceiling is prorated by paid days over the period's days. Example: minimum wage
            ' 100 gives 1500; with a 15-day period and 10 paid days the ceiling becomes 1000.
            mSub = mSub / mPER.Dias * mDias

            Dim mLim As Double

            ' A captured 45 uses only Cap1, unlike the Cap1/Cap2/Cap3 cascade used elsewhere, and
            ' it replaces the per-day rate, though it is still limited by the ceiling below.
            If mColl.Item("45").Capturado Then
                mLim = mColl.Item("45").Cap1
            Else
                ' Workers whose CategoriaFactor is "S" get the ValesDespensaSc daily amount. Every
                ' other value gets ValesDespensaCc. Either amount is multiplied by paid days.
                If mTR.CategoriaFactor = "S" Then
                    mLim = gPARAMS02.ValesDespensaSc * mDias
                Else
                    mLim = gPARAMS02.ValesDespensaCc * mDias
                End If
            End If

            ' The amount never exceeds the prorated ceiling before rounding.
            If mLim > mSub Then mLim = mSub

            ' Custom rounding: a fraction above 0.5 rounds up, and exactly 0.5 or less rounds
            ' down. So 123.5 becomes 123 and 123.51 becomes 124. Because this happens after the
            ' ceiling, the result can exceed mSub by less than 1.
            If mLim - Decimal.Truncate(mLim) > 0.5 Then
                mLim = Decimal.Truncate(mLim) + 1
            Else
                mLim = Decimal.Truncate(mLim)
            End If

            mColl.Item("45").Total = mLim

            ' Exempt is the smaller of Total and the unrounded ceiling. Example: mSub = 1000.6
            ' rounds Total to 1001, so exempt is 1000.6 and taxable is 0.4.
            Dim mExe As Double = IIf(mColl.Item("45").Total <= mSub, mColl.Item("45").Total, mSub)

            ' EX49 holds the exempt part so it can be added to the global exempt total EXEN.
            mColl.Item("EX49").Total = mExe

            ' These are accumulations (+=). Calling the function twice in one pass adds 45 into
            ' EXEN and PGR1 twice.
            mColl.Item("EXEN").Total += mColl("EX49").Total
            mColl.Item("PGR1").Total += mColl("45").Total - mColl("EX49").Total

            mColl.Item("45").Exento = mExe
            mColl.Item("45").Gravado = mColl.Item("45").Total - mColl.Item("45").Exento


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Supplement to 45 that exists only when captured. It is reset to 0 first, so an uncaptured
    ''' run contributes nothing, and it is fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mColl = mCONCEPTOS
            mColl.Item("45A").Total = 0

            If mColl.Item("45A").Capturado Then
                ' Only Cap1 is used. Cap2 and Cap3 are ignored here.
                mColl.Item("45A").Total = mColl.Item("45A").Cap1
            End If

            ' All of 45A goes into the taxable base PGR1, with no exempt part.
            mColl.Item("PGR1").Total += mColl("45A").Total
            mColl.Item("45A").Exento = 0
            mColl.Item("45A").Gravado = mColl.Item("45A").Total - mColl.Item("45A").Exento


        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    '************************************************************************************
    '* SUBSIDIO POR INCAPACIDAD
    '************************************************************************************
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mColl = mCONCEPTOS
            Dim mTR = mTRABAJADOR

            ' Cap1 is read as a day count paid at 40% of the daily wage, Cap2 as days at the full
            ' daily wage, and Cap3 as a direct amount. Example: SueldoDiario 300 and Cap1 = 5 give
            ' 300 * 0.4 * 5 = 600. When all three are zero, Total is not reset and keeps its prior
            ' value.
            If mColl.Item("46").Cap1 <> 0 Then
                mColl.Item("46").Total = mTR.SueldoDiario * 0.4 * mColl.Item("46").Cap1

            ElseIf mColl.Item("46").Cap2 <> 0 Then
                mColl.Item("46").Total = mTR.SueldoDiario * mColl.Item("46").Cap2

            ElseIf mColl.Item("46").Cap3 <> 0 Then
                mColl.Item("46").Total = mColl.Item("46").Cap3
            End If

            ' The whole amount is taxable and is accumulated into PGR1.
            mColl.Item("PGR1").Total += mColl("46").Total

            mColl.Item("46").Exento = 0
            mColl.Item("46").Gravado = mColl.Item("46").Total - mColl.Item("46").Exento

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    '************************************************************************************
    '* AJUSTE SUELDOS NETOS
    '************************************************************************************
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mColl = mCONCEPTOS


            ' 50 comes only from captured amounts, taking the first nonzero Cap. There is no
            ' reset, so with all Caps at zero an earlier Total would still be added to PGR1 below.
            If mColl.Item("50").Cap1 <> 0 Then
                mColl.Item("50").Total = mColl.Item("50").Cap1

            ElseIf mColl.Item("50").Cap2 <> 0 Then
                mColl.Item("50").Total = mColl.Item("50").Cap2

            ElseIf mColl.Item("50").Cap3 <> 0 Then
                mColl.Item("50").Total = mColl.Item("50").Cap3
            End If


            ' Fully taxable. Nothing is added to EXEN.
            mColl.Item("PGR1").Total += mColl("50").Total

            mColl.Item("50").Exento = 0
            mColl.Item("50").Gravado = mColl.Item("50").Total - mColl.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 50: the first nonzero Cap becomes Total and the whole amount is added to
    ''' PGR1 as taxable, with no exempt part.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mColl = mCONCEPTOS


            ' With no nonzero Cap, Total keeps whatever value it already had and that value is
            ' still accumulated into PGR1.
            If mColl.Item("56B").Cap1 <> 0 Then
                mColl.Item("56B").Total = mColl.Item("56B").Cap1

            ElseIf mColl.Item("56B").Cap2 <> 0 Then
                mColl.Item("56B").Total = mColl.Item("56B").Cap2

            ElseIf mColl.Item("56B").Cap3 <> 0 Then
                mColl.Item("56B").Total = mColl.Item("56B").Cap3
            End If

            mColl.Item("PGR1").Total += mColl("56B").Total

            mColl.Item("56B").Exento = 0
            mColl.Item("56B").Gravado = mColl.Item("56B").Total - mColl.Item("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

#End Region

    '************************************************************************************
    '************************************************************************************
    '* COMIENZAN LOS CALULOS DE IMPUESTOS
    '************************************************************************************
    '************************************************************************************

    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' mIMP1 holds the tax on the plain monthly salary. mIMP2 is reused for each concept's
        ' salary-plus-amount calculation, and its result is read from ISPT right after each call.
        Dim mIMP1 As New CLS_IMPUESTOS
        Dim mIMP2 As New CLS_IMPUESTOS
        Dim mIMP3 As New CLS_IMPUESTOS

        Try

            Dim mColl = mCONCEPTOS

            'Como hay que calcular
            Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' The monthly salary is fixed at 30 days of the daily wage, whatever the calendar
            ' month's length.
            Dim mSueldoMes As Double = mTRABAJADOR.SueldoDiario * 30

            'Calculo el Impuesto del Mes
            Dim mImpuestoMes As Double = 0

            ' This is the baseline tax with which each concept's extra tax is compared.
            mIMP1.CalculoReglamento113SinSubsEmp_(mSueldoMes)

            '27 03 2010 NUEVA FORMULA 
            If mColl.Item("31").Reglamento = 86 Then ' sólo va a estar para este caso

                ' Only the taxable part of 31 (Total minus its exempt EX31) is taxed through this
                ' route.
                Dim mMonto As Double = mColl.Item("31").Total - mColl.Item("EX31").Total
                ' The amount is turned into a monthly equivalent as amount / 365 * 30.4. Example:
                ' 36500 becomes 3040.
                Dim mTotalAnual As Double = (mMonto / 365) * 30.4
                Dim mSueldoTotal As Double = mSueldoMes + mTotalAnual
                mIMP2.CalculoReglamento113SinSubsEmp_(mSueldoTotal)

                ' The extra tax caused by adding the monthly equivalent gives an effective rate,
                ' which is then applied to the whole amount. Example: if the extra tax is 608 on
                ' 3040, the rate is 0.2 and the tax on 36500 is 7300.
                Dim mImpuestoPorElReglameno As Double = mIMP2.ISPT - mIMP1.ISPT
                Dim mTAXRate As Double

                ' Guards the division when the amount is zero, in which case no tax is added.
                If mTotalAnual <> 0 Then
                    mTAXRate = mImpuestoPorElReglameno / mTotalAnual
                    mImpuestoMes = mImpuestoMes + mMonto * mTAXRate
                Else
                    mImpuestoMes = mImpuestoMes + 0
                End If
            Else
                mImpuestoMes = mImpuestoMes + 0
            End If

            ' 31A goes through the same marginal-rate method but uses its full Total, with no
            ' exempt part subtracted. Its tax adds to that of 31.
            If mColl.Item("31A").Reglamento = 86 Then ' sólo va a estar para este caso

                Dim mMonto As Double = mColl.Item("31A").Total
                Dim mTotalAnual As Double = (mMonto / 365) * 30.4
                Dim mSueldoTotal As Double = mSueldoMes + mTotalAnual
                mIMP2.CalculoReglamento113SinSubsEmp_(mSueldoTotal)

                Dim mImpuestoPorElReglameno As Double = mIMP2.ISPT - mIMP1.ISPT
                Dim mTAXRate As Double

                If mTotalAnual <> 0 Then
                    mTAXRate = mImpuestoPorElReglameno / mTotalAnual
                    mImpuestoMes = mImpuestoMes + mMonto * mTAXRate
                Else
                    mImpuestoMes = mImpuestoMes + 0
                End If
            Else
                mImpuestoMes = mImpuestoMes + 0
            End If

            ' The combined result goes only into 51B. 51 and 51A are not touched here.
            mColl.Item("51B").Total = mImpuestoMes

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    '************************************************************************************
    '* IMPUESTO ISR EN TABLA
    '* Objetivo Variables Relevantes para el Calculo del ISR
    '************************************************************************************
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Declared outside the Try so the Catch message can include the worker's Clave.
        Dim mTR As CLS_TRABAJADORc

        '----------------------------------------------------------------------------------------------------------
        ' LOS CALCULOS SON CON LA TABLA SEGÚN LO CONFIGURADO EN FORMULARIOS PARA CADA CORRIDA
        ' ESPECIAL, CONSIDERANDO QUE SOLO PAGUEN RETROACTIVOS Y FINIQUITOS, LOS CALCULOS SON CON
        ' EL SALARIO TRIBUTARIO LIQUIDADO EN EL CONCEPTO '31'
        '----------------------------------------------------------------------------------------------------------

        Try

            mTR = mTRABAJADOR

            Dim mColl = mCONCEPTOS
            ' The taxable base is PGR1 as built by the income formulas for this run, taken without
            ' monthly projection or accumulated amounts.
            Dim mTotalPercep As Double = mColl("PGR1").Total
            Dim mImp1 As Double
            Dim mCred As Double

            'Continuamos Calculando el Impuesto-------------------
            Dim mIspt As Double
            mImp1 = 0 : mCred = 0
            ' The tax and the subsidy are both looked up in the table named by the period's
            ' Tabla_Ispt. When PGR1 is zero or negative, both stay 0.
            If mTotalPercep > 0 Then
                mImp1 = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, mTotalPercep)
                mCred = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, mTotalPercep)
            End If

            '03_02_2011 CAMBIO AUTORIZADO
            'Antes no se le restaban el Crédito, solo se ponia en Cero el Subsidio
            mColl("IMP1").Total = mImp1
            ' IMP1 and CRED are stored so later steps and reports can see the gross tax and the
            ' credit separately.
            mColl("CRED").Total = mCred

            Dim mIsr As Double = 0

            '20 09 2010						
            mIsr = mColl.Item("IMP1").Total - mColl.Item("CRED").Total

            ' A positive net goes to 51 as tax to withhold, and a negative net goes to 51A, kept
            ' negative. A net of exactly zero writes neither, so both keep their previous values.
            If mIsr > 0 Then
                mColl.Item("51").Total = mIsr
                mColl.Item("51A").Total = 0

            ElseIf mIsr < 0 Then
                mColl.Item("51").Total = 0
                mColl.Item("51A").Total = mIsr

            End If


            ' A captured 51 clears 51A and takes the first nonzero Cap. If all Caps are zero, 51
            ' keeps the computed net.
            If mColl.Item("51").Capturado Then
                mColl.Item("51A").Total = 0

                If mColl.Item("51").Cap1 <> 0 Then
                    mColl.Item("51").Total = mColl.Item("51").Cap1

                ElseIf mColl.Item("51").Cap2 <> 0 Then
                    mColl.Item("51").Total = mColl.Item("51").Cap2

                ElseIf mColl.Item("51").Cap3 <> 0 Then
                    mColl.Item("51").Total = mColl.Item("51").Cap3

                End If

            End If

            ' 51A is checked after 51. If both are captured, 51 ends up at 0 and 51A wins.
            If mColl.Item("51A").Capturado Then
                mColl.Item("51").Total = 0
                If mColl.Item("51A").Cap1 <> 0 Then
                    mColl.Item("51A").Total = mColl.Item("51A").Cap1

                ElseIf mColl.Item("51A").Cap2 <> 0 Then
                    mColl.Item("51A").Total = mColl.Item("51A").Cap2

                ElseIf mColl.Item("51A").Cap3 <> 0 Then
                    mColl.Item("51A").Total = mColl.Item("51A").Cap3

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    '************************************************************************************
    '* IMPUESTO SOBRE PRODUCTO DEL TRABAJO
    '* Objetivo Variables Relevantes para el Calculo del ISR
    '************************************************************************************
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        ' Declared outside the Try so the Catch message can include the worker's Clave.
        Dim mTR As CLS_TRABAJADORc

        '----------------------------------------------------------------------------------------------------------
        'SIEMPRE SE VERIFICARÁ QUE EL IMPUESTO DE LA RETROACTIVIDAD O FINIQUITO SIEMPRE SEA SUPERIOR AL NORMAL
        'ESTE PARA OBTENER EL IMPUESTO, ESTE CALCULO DEBERÁ SER VOLVER A HACER EL CALCULO DEL IMPUESTO NORMAL
        'Y TOMAR LA MEJOR OPCIÓN
        '----------------------------------------------------------------------------------------------------------

        'DADO QUE UTILIZA EL ISR MENSUALIZADO ES CONVENIENTE CALCULARLO DE NUEVA CUENTA EN LA CORRIDA
        'DEL ÚLTIMO PERIODO. 
        '*************************************************************************
        '* MODIFICADO EL 26 DE SEPTIEMBRE DE 2005  CON RESPECTO A LA GRAVABLE DE T.E
        '* SE LE AGREGA LA PARTE PROPORCIONAL DE PRIMA DOMINICAL.
        '*************************************************************************
        Try

            mTR = mTRABAJADOR

            Dim mColl = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mAcks = mANUALES
            Dim mIngMesEsteCalc As Double
            ' DiasProyecta is the number of days used to turn the run's income into a monthly
            ' figure and back.
            Dim mDiasDd2 As Double = gPARAMS02.DiasProyecta

            ' The current run's days include DPEND, DIASC and SEPD. The month's earlier days count
            ' only DVIG, DPEND and DVAC from the monthly accumulators.
            Dim mDvigEsta As Double = mColl.Item("DVIG").Total + mColl.Item("DPEND").Total + mColl.Item("DVAC").Total + mColl.Item("DIASC").Total + mColl.Item("SEPD").Total
            Dim mDvigPrev As Double = mAcks.Item("DVIG").AcumuladoMensual + mAcks.Item("DPEND").AcumuladoMensual + mAcks.Item("DVAC").AcumuladoMensual
            Dim mDiasTot As Double = mDvigEsta + mDvigPrev

            ' Tax is computed only when this run has positive taxable income. Otherwise IMP1, SUBS
            ' and CRED are zeroed below.
            If mColl.Item("PGR1").Total > 0 Then
                '-------------------
                If mPer.IsMesFin Then
                    'Son Tipo Finiquitom. Sólo los cálculos del retroactivo
                    mIngMesEsteCalc = IIf(mDvigEsta > 0, mAcks.Item("PGR1").AcumuladoMensual + mColl.Item("PGR1").Total, 0) 'Dd2

                Else 'Si es un normal
                    ' In a normal run the month's income so far plus this run is divided by this
                    ' run's days and multiplied by DiasProyecta. Example: accumulated 0, current
                    ' 5000, 15 days and 30.4 give 10133.33. At month end the plain sum is used
                    ' instead.
                    mIngMesEsteCalc = IIf(mDvigEsta > 0, ((mAcks.Item("PGR1").AcumuladoMensual + mColl.Item("PGR1").Total) / mDvigEsta) * mDiasDd2, 0) 'Dd2
                End If

                '18 05 2010 CAPTURA P/C
                If mColl.Item("PGR1").Cap1 <> 0 Then
                    ' A nonzero PGR1 Cap replaces both the run's PGR1 and the monthly base
                    ' directly, with no projection. The Capturado flag is not checked.
                    mColl.Item("PGR1").Total = mColl("PGR1").Cap1
                    mIngMesEsteCalc = mColl("PGR1").Total
                ElseIf mColl.Item("PGR1").Cap2 <> 0 Then
                    mColl.Item("PGR1").Total = mColl("PGR1").Cap2
                    mIngMesEsteCalc = mColl("PGR1").Total

                ElseIf mColl.Item("PGR1").Cap3 <> 0 Then
                    mColl.Item("PGR1").Total = mColl("PGR1").Cap3
                    mIngMesEsteCalc = mColl("PGR1").Total
                End If

                ' The tax comes from the matching row of table 113, and the credit comes from the
                ' CuotaFija of the matching row of table 115.
                Dim mTablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mIngMesEsteCalc)
                Dim mTablaImpSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mIngMesEsteCalc)
                Dim mTablaSubAEmp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mIngMesEsteCalc)

                Dim L_LimInf As Double = mTablaImp.LimiteInferior
                Dim Val2_CuoFij As Double = mTablaImp.CuotaFija
                Dim Val2_FacPro As Double = mTablaImp.Excedente / 100

                ' Example: income 10000, lower limit 8000, Excedente 20 and CuotaFija 500 give
                ' 2000 * 0.2 + 500 = 900 for the month.
                Dim mIspt As Double = (mIngMesEsteCalc - L_LimInf) * Val2_FacPro + Val2_CuoFij 'Dd3
                ' At month end the tax already withheld this month is subtracted. In a normal run
                ' the monthly tax is scaled back to this run's days, so 900 / 30.4 * 15 = 444.08.
                If mPer.IsMesFin Then
                    mIspt = mIspt - mAcks.Item("IMP1").AcumuladoMensual 'Dd4
                Else
                    mIspt = mIspt / mDiasDd2 * mDvigEsta
                End If

                mColl.Item("IMP1").Total = mIspt

                '18 05 2010 CAPTURA P/C
                If mColl.Item("IMP1").Capturado Then
                    If mColl.Item("IMP1").Cap1 <> 0 Then
                        mColl.Item("IMP1").Total = mColl("IMP1").Cap1
                    ElseIf mColl.Item("IMP1").Cap2 <> 0 Then
                        mColl.Item("IMP1").Total = mColl("IMP1").Cap2
                    ElseIf mColl.Item("IMP1").Cap3 <> 0 Then
                        mColl.Item("IMP1").Total = mColl("IMP1").Cap3
                    End If
                End If
                ' SUBS is always 0 on this route, so the net below depends only on IMP1 and CRED.
                mColl.Item("SUBS").Total = 0
                ' The credit follows the same month-end or per-day scaling as the tax.
                Dim mCred As Double = mTablaSubAEmp.CuotaFija
                If mPer.IsMesFin Then
                    mCred = mCred - mAcks.Item("CRED").AcumuladoMensual ' Dd5
                Else
                    mCred = mCred / mDiasDd2 * mDvigEsta
                End If
                mColl.Item("CRED").Total = mCred

                '18 05 2010 CAPTURA P/C
                If mColl.Item("CRED").Cap1 <> 0 Then
                    ' Nonzero CRED Caps override without checking Capturado.
                    mColl.Item("CRED").Total = mColl("CRED").Cap1
                ElseIf mColl.Item("CRED").Cap2 <> 0 Then
                    mColl.Item("CRED").Total = mColl("CRED").Cap2
                ElseIf mColl.Item("CRED").Cap3 <> 0 Then
                    mColl.Item("CRED").Total = mColl("CRED").Cap3
                End If

            Else 'NOS ES ESTAN PAGANDO QUINCENA EN DIAS QUE YA PAGARON EN SEMANA SOLO LAS VACACIONES
                ' No taxable income in this run gives no tax and no credit.
                mColl.Item("IMP1").Total = 0
                mColl.Item("SUBS").Total = 0
                mColl.Item("CRED").Total = 0
            End If

            ' A net of exactly zero leaves 51 and 51A with their earlier values.
            Dim mDifImp As Double = mColl.Item("IMP1").Total - (mColl.Item("SUBS").Total + mColl.Item("CRED").Total)

            If mDifImp > 0 Then
                mColl.Item("51").Total = mDifImp
                mColl.Item("51A").Total = 0

            ElseIf mDifImp < 0 Then
                mColl.Item("51").Total = 0
                mColl.Item("51A").Total = mDifImp

            End If

            '18 05 2010 AQUI SE PRENDE SI ESTÁ PAGANDO Y EXISTE IMPUESTO
            'EXTEMPORANEO
            If mColl.Item("IMP1").Total < 0 Then
                ' A negative IMP1 is moved as a positive amount into 800, and both 51 and 51A are
                ' cleared. Example: IMP1 = -120 makes 800 = 120.
                mColl.Item("800").Total = mColl.Item("IMP1").Total * -1
                mColl.Item("51").Total = 0 : mColl.Item("51A").Total = 0
            End If

            ' At month end a negative 51A is prorated to the month's days, as 51A / DiasProyecta *
            ' total days. Example: -300 with 30 days and 30.4 gives -296.05. It is skipped when
            ' the 800 step above has already cleared 51A.
            If mPer.IsMesFin And mColl.Item("51A").Total < 0 Then
                mColl.Item("51A").Total = mColl.Item("51A").Total / mDiasDd2 * mDiasTot
            End If

            '18 05 2010 AQUI SE PRENDE SI YA ESTÁ CAPTURADO EL 51 O 51A
            If mColl.Item("51").Capturado Then
                ' Captured 51 or 51A override as in the table method, and if both are captured 51A
                ' wins with 51 at 0.
                mColl.Item("51A").Total = 0
                If mColl.Item("51").Cap1 <> 0 Then
                    mColl.Item("51").Total = mColl("51").Cap1
                    mDifImp = mColl.Item("51").Total
                ElseIf mColl.Item("51").Cap2 <> 0 Then
                    mColl.Item("51").Total = mColl("51").Cap2
                    mDifImp = mColl.Item("51").Total
                ElseIf mColl.Item("51").Cap3 <> 0 Then
                    mColl.Item("51").Total = mColl("51").Cap3
                    mDifImp = mColl.Item("51").Total
                End If
            End If
            If mColl.Item("51A").Capturado Then
                mColl.Item("51").Total = 0
                If mColl.Item("51A").Cap1 <> 0 Then
                    mColl.Item("51A").Total = mColl("51A").Cap1
                    mDifImp = mColl.Item("51A").Total
                ElseIf mColl.Item("51A").Cap2 <> 0 Then
                    mColl.Item("51A").Total = mColl("51A").Cap2
                    mDifImp = mColl.Item("51A").Total
                ElseIf mColl.Item("51A").Cap3 <> 0 Then
                    mColl.Item("51A").Total = mColl("51A").Cap3
                    mDifImp = mColl.Item("51A").Total
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    '************************************************************************************
    '* IMPUESTO SOBRE PRODUCTO DEL TRABAJO
    '* Proyecta Calculo ISPT
    '************************************************************************************
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        ' Declared outside the Try so the Catch message can include the worker's Clave.
        Dim mTR As CLS_TRABAJADORc

        '----------------------------------------------------------------------------------------------------------
        'SIEMPRE SE VERIFICARÁ QUE EL IMPUESTO DE LA RETROACTIVIDAD O FINIQUITO SIEMPRE SEA SUPERIOR AL NORMAL
        'ESTE PARA OBTENER EL IMPUESTO, ESTE CALCULO DEBERÁ SER VOLVER A HACER EL CALCULO DEL IMPUESTO NORMAL
        'Y TOMAR LA MEJOR OPCIÓN
        '----------------------------------------------------------------------------------------------------------

        'DADO QUE UTILIZA EL ISR MENSUALIZADO ES CONVENIENTE CALCULARLO DE NUEVA CUENTA EN LA CORRIDA
        'DEL ÚLTIMO PERIODO. 


        Try

            mTR = mTRABAJADOR

            Dim mColl = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mAcks = mANUALES

            ' The count of the month's periods still to pay, including this one, is never less
            ' than 1. Example: 4 periods in the month with this being the 2nd gives 3.
            Dim mTabBaj As Integer = (mPer.SecuenciasMes - mPer.SecuenciaActual) + 1
            If mTabBaj <= 0 Then mTabBaj = 1

            Dim mToISR As Double
            '**** 25 ABRIL 2007 SE CANCELO POR ESO AHORA
            'el Cap es el acumulado del mes
            If mColl.Item("PGR1").Capturado Then
                ' A captured PGR1 uses Cap1 as the month's income even when Cap1 is zero. A zero
                ' makes PGR1 0, and the tax is then zeroed below.
                mColl.Item("PGR1").Total = mColl("PGR1").Cap1
                mToISR = mColl.Item("PGR1").Total
            Else
                ' The month is projected by assuming every remaining period pays what this one
                ' does, plus what was already paid. Example: 5000 * 3 + 5000 = 20000.
                mToISR = mColl.Item("PGR1").Total * mTabBaj + mAcks.Item("PGR1").AcumuladoMensual
            End If

            Dim mIsr As Double = 0

            ' The tables are looked up only for positive PGR1. Otherwise IMP1, CRED and SUBS are
            ' zeroed.
            If mColl.Item("PGR1").Total > 0 Then

                '12042010 CAMBIO A NUEVAS TABLAS
                Dim mTablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mToISR)
                Dim mTablaImpSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mToISR)
                Dim mTablaSubAEmp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mToISR)

                'Calcular el Impuesto
                If mColl.Item("IMP1").Capturado Then
                    mColl.Item("IMP1").Total = mColl("IMP1").Cap1
                Else
                    Dim L_LimInf As Double = mTablaImp.LimiteInferior
                    Dim Val2_CuoFij As Double = mTablaImp.CuotaFija
                    Dim Val2_FacPro As Double = mTablaImp.Excedente / 100
                    ' The tax for the projected month, minus what was already withheld this month,
                    ' leaves the tax still due.
                    Dim mISPT As Double = (mToISR - L_LimInf) * Val2_FacPro + Val2_CuoFij
                    mColl.Item("IMP1").Total = mISPT - mAcks.Item("IMP1").AcumuladoMensual

                End If
                'Calcular el Credito al Salario
                If mColl.Item("CRED").Capturado Then
                    mColl.Item("CRED").Total = mColl("CRED").Cap1
                Else
                    Dim mSubAEmp As Double = mTablaSubAEmp.CuotaFija
                    ' The credit still due is the table's CuotaFija minus the credit already given
                    ' this month.
                    mColl.Item("CRED").Total = mSubAEmp - mAcks.Item("CRED").AcumuladoMensual
                End If

                ' The amount still due is spread evenly over the remaining periods, and captured
                ' Cap1 values are divided too. Example: monthly tax 3000 minus 600 withheld, over
                ' 3 periods, gives 800.
                mColl.Item("IMP1").Total = mColl("IMP1").Total / mTabBaj
                mColl.Item("CRED").Total = mColl("CRED").Total / mTabBaj

            Else 'NOS ES ESTAN PAGANDO QUINCENA EN DIAS QUE YA PAGARON EN SEMANA SOLO LAS VACACIONES

                mColl.Item("IMP1").Total = 0
                mColl.Item("CRED").Total = 0
                mColl.Item("SUBS").Total = 0

            End If

            ' 051008 sólo faltaba restarle crédito al Salario


            Dim mDifImp As Double = mColl.Item("IMP1").Total - mColl.Item("CRED").Total

            ' A net of exactly zero writes neither 51 nor 51A.
            If mDifImp > 0 Then
                mColl.Item("51").Total = mDifImp
                mColl.Item("51A").Total = 0

            ElseIf mDifImp < 0 Then
                mColl.Item("51").Total = 0
                mColl.Item("51A").Total = mDifImp

            End If


            ' Captured values override the computed ones. 51A is checked last, so if both are
            ' captured 51A wins and 51 is 0.
            If mColl.Item("51").Capturado Then
                If mColl.Item("51").Cap1 <> 0 Then
                    mColl.Item("51").Total = mColl("51").Cap1

                ElseIf mColl.Item("51").Cap2 <> 0 Then
                    mColl.Item("51").Total = mColl("51").Cap2


                ElseIf mColl.Item("51").Cap3 <> 0 Then
                    mColl.Item("51").Total = mColl("51").Cap3
                End If

                mColl.Item("51A").Total = 0
            End If

            If mColl.Item("51A").Capturado Then
                If mColl.Item("51A").Cap1 <> 0 Then
                    mColl.Item("51A").Total = mColl("51A").Cap1


                ElseIf mColl.Item("51A").Cap2 <> 0 Then
                    mColl.Item("51A").Total = mColl("51A").Cap2


                ElseIf mColl.Item("51A").Cap3 <> 0 Then
                    mColl.Item("51A").Total = mColl("51A").Cap3
                End If

                mColl.Item("51").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object


        ' Declared outside the Try so the Catch message can include the worker's Clave.
        Dim mTR As CLS_TRABAJADORc

        '----------------------------------------------------------------------------------------------------------
        'SIEMPRE SE VERIFICARÁ QUE EL IMPUESTO DE LA RETROACTIVIDAD O FINIQUITO SIEMPRE SEA SUPERIOR AL NORMAL
        'ESTE PARA OBTENER EL IMPUESTO, ESTE CALCULO DEBERÁ SER VOLVER A HACER EL CALCULO DEL IMPUESTO NORMAL
        'Y TOMAR LA MEJOR OPCIÓN
        '----------------------------------------------------------------------------------------------------------

        'DADO QUE UTILIZA EL ISR MENSUALIZADO ES CONVENIENTE CALCULARLO DE NUEVA CUENTA EN LA CORRIDA
        'DEL ÚLTIMO PERIODO. 

        Try

            mTR = mTRABAJADOR

            Dim mColl = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mAcks = mANUALES

            ' Same count of remaining periods as in the plain projection, held as a Double and
            ' never below 1.
            Dim mTabBaj As Double = (mPer.SecuenciasMes - mPer.SecuenciaActual) + 1
            If mTabBaj <= 0 Then mTabBaj = 1

            ' A period is 7 days for "SEMANAL" and 15 for any other category.
            Dim mDiasTabla As Integer = IIf(mPer.Categoria = "SEMANAL", 7, 15)
            ' ayer 27 11 2010 fue la 1 Nomina Semanal
            ' ya se supone que se debe de descontar
            Dim mDiasTablaFecha As Double = IIf(mPer.IsMesFin, 0, mTabBaj * mDiasTabla)
            'aqui se mueve el desgraciado
            If mDiasTablaFecha > 0 Then mDiasTablaFecha = mDiasTablaFecha - mDiasTabla

            ' This is the days left in the month, including this period: 3 remaining weekly
            ' periods give 21. mDiasTablaFecha is the same figure minus the current period (14),
            ' and it is used for projecting the future wage. Both are 0 at month end.
            Dim mDiasTablaFechaDescuenta As Double = IIf(mPer.IsMesFin, 0, mTabBaj * mDiasTabla)

            ' The month's length in table days. Example: 4 weekly periods give 28.
            Dim mDiasTablaMes As Integer = mPer.SecuenciasMes * mDiasTabla

            'Dias del Actual
            Dim mDvigEstaSUBS As Double = mColl.Item("DVIG").Total + mColl.Item("SEPD").Total + mColl.Item("DVAC").Total
            '+ DMIN Que Debe Paga una Compañia Falta Script
            ' PDT se subtotaliza para poder hacer la comparación
            ' con el acumulado no con el calculado al call...
            Dim mToSubtotDias As Integer = mDvigEstaSUBS + mAcks.Item("DVIG").AcumuladoMensual + mAcks.Item("SEPD").AcumuladoMensual + mAcks.Item("DVAC").AcumuladoMensual

            '-----------------------------'-----------------------------'----------------------------
            'aqui el cambio para 259

            Dim mToISR As Double
            ' A captured PGR1 uses Cap1 as the base. Otherwise the base is this run plus the
            ' month's accumulated income plus the daily wage over the future days. Example: 2100 +
            ' 4200 + 300 * 14 = 10500.
            If mColl.Item("PGR1").Capturado Then
                mColl.Item("PGR1").Total = mColl("PGR1").Cap1
                mToISR = mColl.Item("PGR1").Total
            Else
                mToISR = mColl.Item("PGR1").Total + mAcks.Item("PGR1").AcumuladoMensual + (mTR.SueldoDiario * mDiasTablaFecha)
            End If

            'Calcular el Impuesto
            Dim mIsr As Double = 0

            ' The tables are used only for positive PGR1. Otherwise IMP1 and CRED are zeroed and
            ' SUBS is not touched.
            If mColl.Item("PGR1").Total > 0 Then

                '12042010 CAMBIO A NUEVAS TABLAS
                Dim mTablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mToISR)
                Dim mTablaImpSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mToISR)
                Dim mTablaSubAEmp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mToISR)

                ' A captured IMP1 Cap1 is taken as the run's tax with no proration.
                If mColl.Item("IMP1").Capturado Then
                    mColl.Item("IMP1").Total = mColl("IMP1").Cap1
                Else
                    'Calcular el Impuesto
                    Dim L_LimInf As Double = mTablaImp.LimiteInferior
                    Dim Val2_CuoFij As Double = mTablaImp.CuotaFija
                    Dim Val2_FacPro As Double = mTablaImp.Excedente / 100
                    ' The tax for the projected month comes from table 113 by the same limit,
                    ' Excedente and CuotaFija formula.
                    Dim mISPT As Double = (mToISR - L_LimInf) * Val2_FacPro + Val2_CuoFij
                    'Como va descontando el acumulado que ya se enteró al SAT
                    If mPer.Categoria = "SEMANAL" Then
                        ' Weekly runs at month end owe the monthly tax minus what was withheld.
                        ' Other weekly runs owe that remainder scaled by this run's days over the
                        ' remaining days. Example: (1000 - 200) / 21 * 7 = 266.67. With no days at
                        ' all the tax is 0.
                        If mPer.IsMesFin Then
                            If (mToSubtotDias + mDvigEstaSUBS) = 0 Then
                                mColl.Item("IMP1").Total = 0
                            Else
                                mColl.Item("IMP1").Total = mISPT - mAcks.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (mToSubtotDias + mDvigEstaSUBS) = 0 Then
                                mColl.Item("IMP1").Total = 0
                            Else
                                mColl.Item("IMP1").Total = ((mISPT - mAcks.Item("IMP1").AcumuladoMensual) / mDiasTablaFechaDescuenta) * mDvigEstaSUBS
                            End If
                        End If
                    End If
                    ' Fortnightly runs outside month end do not subtract the accumulated tax: 1000
                    ' / 30 * 15 = 500 with 2 periods left. For a category other than SEMANAL or
                    ' QUINCENAL, IMP1 is not written here and keeps its prior Total.
                    If mPer.Categoria = "QUINCENAL" Then

                        If mPer.IsMesFin Then
                            If (mToSubtotDias + mDvigEstaSUBS) = 0 Then
                                mColl.Item("IMP1").Total = 0
                            Else
                                mColl.Item("IMP1").Total = mISPT - mAcks.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If (mToSubtotDias + mDvigEstaSUBS) = 0 Then
                                mColl.Item("IMP1").Total = 0
                            Else
                                mColl.Item("IMP1").Total = (mISPT / mDiasTablaFechaDescuenta) * mDvigEstaSUBS
                            End If
                        End If
                    End If
                End If
                'Calcular el Credito al Salario
                If mColl.Item("CRED").Capturado Then
                    mColl.Item("CRED").Total = mColl("CRED").Cap1
                Else
                    'Calcular el Impuesto
                    Dim mSubAEmp As Double = mTablaSubAEmp.CuotaFija
                    ' A positive table credit is prorated with the same weekly and fortnightly
                    ' rules as the tax.
                    If mSubAEmp > 0 Then

                        If mPer.Categoria = "SEMANAL" Then
                            If mPer.IsMesFin Then
                                If (mToSubtotDias + mDvigEstaSUBS) = 0 Then
                                    mColl.Item("CRED").Total = 0
                                Else
                                    mColl.Item("CRED").Total = mSubAEmp - mAcks.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If (mToSubtotDias + mDvigEstaSUBS) = 0 Then
                                    mColl.Item("CRED").Total = 0
                                Else
                                    mColl.Item("CRED").Total = ((mSubAEmp - mAcks.Item("CRED").AcumuladoMensual) / mDiasTablaFechaDescuenta) * mDvigEstaSUBS
                                End If
                            End If
                        End If
                        If mPer.Categoria = "QUINCENAL" Then
                            If mPer.IsMesFin Then
                                If (mToSubtotDias + mDvigEstaSUBS) = 0 Then
                                    mColl.Item("CRED").Total = 0
                                Else
                                    mColl.Item("CRED").Total = mSubAEmp - mAcks.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If (mToSubtotDias + mDvigEstaSUBS) = 0 Then
                                    mColl.Item("CRED").Total = 0
                                Else
                                    mColl.Item("CRED").Total = (mSubAEmp / mDiasTablaFechaDescuenta) * mDvigEstaSUBS
                                End If
                            End If
                        End If
                    Else
                        ' When the table gives no credit for the projected income, any credit
                        ' given earlier this month is reversed by a negative CRED. Example: 150
                        ' accumulated gives -150.
                        mColl.Item("CRED").Total = 0
                        If mAcks.Item("CRED").AcumuladoMensual > 0 Then
                            mColl.Item("CRED").Total = mAcks.Item("CRED").AcumuladoMensual * -1
                        End If 'fin de acumulados negativos
                    End If 'fin de subsidio positivo
                End If
            Else 'NOS ES ESTAN PAGANDO QUINCENA EN DIAS QUE YA PAGARON EN SEMANA SOLO LAS VACACIONES

                ' SUBS is not reset on this route.
                mColl.Item("IMP1").Total = 0
                mColl.Item("CRED").Total = 0

            End If

            ' 051008 sólo faltaba restarle crédito al Salario


            Dim mDifImp As Double = mColl.Item("IMP1").Total - mColl.Item("CRED").Total

            ' A net of exactly zero leaves 51 and 51A as they were.
            If mDifImp > 0 Then
                mColl.Item("51").Total = mDifImp
                mColl.Item("51A").Total = 0
            ElseIf mDifImp < 0 Then
                mColl.Item("51").Total = 0
                mColl.Item("51A").Total = mDifImp
            End If

            ' Outside month end a negative net is not paid out. Both results are cleared, and CRED
            ' is set equal to IMP1 so the two cancel.
            If Not mPer.IsMesFin And mColl.Item("51A").Total <> 0 Then
                mColl.Item("51").Total = 0
                mColl.Item("51A").Total = 0
                mColl.Item("CRED").Total = mColl.Item("IMP1").Total
            End If
            ' At month end a negative 51A is scaled by the month's DVIG and SEPD days over the
            ' month's table days. Example: -400 with 21 of 28 days gives -300.
            If mPer.IsMesFin And mColl.Item("51A").Total < 0 Then
                mColl.Item("51A").Total = mColl.Item("51A").Total / mDiasTablaMes * (mAcks.Item("DVIG").AcumuladoMensual + mAcks.Item("SEPD").AcumuladoMensual + mDvigEstaSUBS)

            End If

            '-----------------------------'-----------------------------'----------------------------

            If mColl.Item("51").Capturado Then
                ' Captured 51 or 51A override the results. 51A is checked last, so if both are
                ' captured 51A wins and 51 becomes 0.
                If mColl.Item("51").Cap1 <> 0 Then
                    mColl.Item("51").Total = mColl("51").Cap1

                ElseIf mColl.Item("51").Cap2 <> 0 Then
                    mColl.Item("51").Total = mColl("51").Cap2


                ElseIf mColl.Item("51").Cap3 <> 0 Then
                    mColl.Item("51").Total = mColl("51").Cap3
                End If

                mColl.Item("51A").Total = 0
            End If

            If mColl.Item("51A").Capturado Then
                If mColl.Item("51A").Cap1 <> 0 Then
                    mColl.Item("51A").Total = mColl("51A").Cap1


                ElseIf mColl.Item("51A").Cap2 <> 0 Then
                    mColl.Item("51A").Total = mColl("51A").Cap2


                ElseIf mColl.Item("51A").Cap3 <> 0 Then
                    mColl.Item("51A").Total = mColl("51A").Cap3
                End If

                mColl.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & mTR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
