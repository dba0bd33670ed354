' Computes payroll deduction concepts 51B through 55 for one worker and period. Each method reads
' and writes the Total, Cap1 to Cap3, Capturado, Exento and Saldo fields of concepts that it looks
' up by code in the shared concept collection. No method returns a value, so results pass only
' through that collection, and a later method sees whatever earlier ones wrote; for example,
' d_55_PENSION_ALIMENTICIA_ reads the 51, 51A and 52 totals. In most methods a captured value on a
' concept takes precedence over the computed one. Every method wraps its work in a Try, shows any
' exception message in a message box tagged with the method name, and returns, leaving totals
' already written in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraCore.v5._2._5._2
Partial Public Class CLS_ROYAL : Implements I_FORMULARIO
    ''' <summary>
    ''' Basado en el reglamento 113
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Taxes the 30 minus EX30 amount (prima) and the 21 minus EX21 amount (PTU) at a marginal
        ' rate. Each amount is spread over a year, and its 30-day share is added to a 30-day
        ' ordinary salary. The extra ISPT this causes, divided by the share, gives the rate that
        ' is then applied to the whole amount.
        Dim tmp_CJTO_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        ' tmp_AguinaldoPromedioDiario first holds the 30-day share of the prima amount and later
        ' the share of the PTU amount.
        Dim tmp_SalarioDIario, tmp_SueldoPorDiasTrabajados, tmp_AguinaldoPromedioDiario, tmp_BaseGravableReglamento113_SinExento, tmp_ISPT_con_aguinaldo As Double
        Dim tmp_ImpuestoCalcGravReglamento113_SinExento As Double

        Dim tmpDiasPeriodo As Integer
        Dim tmp_PTU_Exento, tmp_PrimaVacacionesExento As Double

        Dim tmp_ImpuestoCalculado51_PTU, tmp_ImpuestoCalculado51PrimaVac As Double

        'Declaracion De Variables
        Dim tmpImpuestoOrdinario As New CLS_IMPUESTOS
        ' Separate tax objects keep the ordinary ISPT on tmpImpuestoOrdinario intact while the
        ' prima and PTU bases are taxed, since both differences below subtract it.
        Dim tmpImpuestoOtros As New CLS_IMPUESTOS
        Dim tmpImpuestoPrimaOTROS As New CLS_IMPUESTOS


        Try


            tmp_CJTO_CONCEPTOS = mCONCEPTOS
            ' The base always uses 30 days, whatever the real length of the period.
            tmpDiasPeriodo = 30
            'Obtengo la base del trabajador por los dias a tablas
            tmp_SalarioDIario = mTRABAJADOR.SueldoDiario

            ' Example: a SueldoDiario of 500 gives 15000.
            tmp_SueldoPorDiasTrabajados = tmp_SalarioDIario * tmpDiasPeriodo

            'Obtengo el ISPT del trabajador por los dias trabajados sin aguinaldo
            tmpImpuestoOrdinario.CalculoReglamento113SinSubsEmp_(tmp_SueldoPorDiasTrabajados)

            ' The prima part is computed only when concept 30 carries Reglamento 86; otherwise it
            ' is 0.
            If tmp_CJTO_CONCEPTOS("30").Reglamento = 86 Then
                ' A captured 51B supplies the prima part directly from Cap1, even when Cap1 is 0,
                ' and skips both the calculation and the 890Z/590Z check.
                If tmp_CJTO_CONCEPTOS("51B").Capturado Then

                    tmp_ImpuestoCalculado51PrimaVac = tmp_CJTO_CONCEPTOS("51B").Cap1

                Else

                    'Primer Calculo Prima DeVacaciones
                    tmp_PrimaVacacionesExento = tmp_CJTO_CONCEPTOS("30").Total - tmp_CJTO_CONCEPTOS("EX30").Total
                    '01/08/2018
                    'NO se incluye la PD
                    tmp_AguinaldoPromedioDiario = (tmp_PrimaVacacionesExento / 365) * tmpDiasPeriodo

                    ' Worked example: a 30 Total minus EX30 Total of 3650 gives a share of 3650 /
                    ' 365 * 30 = 300, so with a salary of 15000 the base is 15300.
                    tmp_BaseGravableReglamento113_SinExento = tmp_SueldoPorDiasTrabajados + tmp_AguinaldoPromedioDiario

                    tmpImpuestoPrimaOTROS.CalculoReglamento113SinSubsEmp_(tmp_BaseGravableReglamento113_SinExento)

                    ' This is the extra ISPT caused by adding the share to the ordinary base; with
                    ' an ISPT of 2460 on 15300 and 2400 on 15000 the difference is 60.
                    tmp_ISPT_con_aguinaldo = tmpImpuestoPrimaOTROS.ISPT - tmpImpuestoOrdinario.ISPT

                    ' A zero share, which occurs when the 30 and EX30 totals are equal, would
                    ' divide by zero, so the prima part is set to 0 instead.
                    If tmp_AguinaldoPromedioDiario <> 0 Then
                        ' Dividing by the share gives the marginal rate, 60 / 300 = 0.2, which is
                        ' then applied to the whole amount: 3650 * 0.2 = 730.
                        tmp_ImpuestoCalcGravReglamento113_SinExento = tmp_ISPT_con_aguinaldo / tmp_AguinaldoPromedioDiario

                        tmp_ImpuestoCalculado51PrimaVac = tmp_PrimaVacacionesExento * tmp_ImpuestoCalcGravReglamento113_SinExento
                    Else
                        tmp_ImpuestoCalculado51PrimaVac = 0
                    End If

                    ' If either 890Z or 590Z is captured and either has a nonzero Cap1, the
                    ' computed prima part is discarded; the PTU part below is not affected.
                    If (tmp_CJTO_CONCEPTOS("890Z").Capturado Or tmp_CJTO_CONCEPTOS("590Z").Capturado) And (tmp_CJTO_CONCEPTOS("890Z").Cap1 <> 0 Or tmp_CJTO_CONCEPTOS("590Z").Cap1 <> 0) Then
                        tmp_ImpuestoCalculado51PrimaVac = 0
                    End If

                End If

            Else
                tmp_ImpuestoCalculado51PrimaVac = 0
            End If

            ' The PTU part follows the same scheme for concept 21 with Reglamento 86, using 21
            ' minus EX21 against the same ordinary ISPT baseline. No captured override exists for
            ' this part.
            If tmp_CJTO_CONCEPTOS("21").Reglamento = 86 Then
                'El calculo del periodo sigue siendo sin agui = 365

                '****************************************
                'No se incluye la PD a la PTU
                tmp_PTU_Exento = tmp_CJTO_CONCEPTOS("21").Total - tmp_CJTO_CONCEPTOS("EX21").Total
                tmp_AguinaldoPromedioDiario = (tmp_PTU_Exento / 365) * tmpDiasPeriodo
                '****************************************


                tmp_BaseGravableReglamento113_SinExento = tmp_SueldoPorDiasTrabajados + tmp_AguinaldoPromedioDiario

                tmpImpuestoOtros.CalculoReglamento113SinSubsEmp_(tmp_BaseGravableReglamento113_SinExento)

                tmp_ISPT_con_aguinaldo = tmpImpuestoOtros.ISPT - tmpImpuestoOrdinario.ISPT

                'Calculo sin PD
                If tmp_AguinaldoPromedioDiario <> 0 Then
                    tmp_ImpuestoCalcGravReglamento113_SinExento = tmp_ISPT_con_aguinaldo / tmp_AguinaldoPromedioDiario

                    tmp_ImpuestoCalculado51_PTU = tmp_PTU_Exento * tmp_ImpuestoCalcGravReglamento113_SinExento
                Else
                    tmp_ImpuestoCalculado51_PTU = 0
                End If

            Else
                'No hay PTU
                tmp_ImpuestoCalculado51_PTU = 0
            End If

            ' 51B Total is the sum of both parts. d_51B_AJUSTE_ISPT_ can later replace it when any
            ' 51B capture is nonzero.
            tmp_CJTO_CONCEPTOS("51B").Total = tmp_ImpuestoCalculado51PrimaVac + tmp_ImpuestoCalculado51_PTU

            ' In a period flagged IsEspecial but not IsEspecial2, the 51A, 51, IMP1 and CRED
            ' totals are zeroed after 51B is written, so later readers such as
            ' d_55_PENSION_ALIMENTICIA_ see zeros there.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then

                tmp_CJTO_CONCEPTOS("51A").Total = 0
                tmp_CJTO_CONCEPTOS("51").Total = 0
                tmp_CJTO_CONCEPTOS("IMP1").Total = 0
                tmp_CJTO_CONCEPTOS("CRED").Total = 0

            End If


        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' AGUINALDO SOBRE COMISIONES POR REGLAMENTO 79 Art 3º
    ''' After 51xx_ISPT_ANUAL_ANTE
    ''' Varios Esquemas
    ''' Debe de ejecutarse Despues de todos los impuestos de primas
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Applies the worker's effective monthly ISPT rate to the PGR3 total and writes the
        ' product to 51C.
        Dim tmp_cjto As CLS_COLLECTION_CONCEPTOS
        Dim dias_del_mes As Integer
        Dim salario_diario As Double
        Dim salario_base As Double
        Dim tmp_PorcISPT As Double = 0
        Dim tmp_perc51C As Double
        'DECLARCION DE VARIABLES
        Dim tmp_DatosCalculo As New CLS_IMPUESTOS

        Try
            tmp_cjto = mCONCEPTOS

            '2- OBTENER SALARIO DIARIO 
            dias_del_mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            salario_diario = mTRABAJADOR.SueldoDiario
            ' The base uses the calendar days of the month that contains FechaInicial; February in
            ' a non-leap year gives 28, so a SueldoDiario of 400 yields 11200.
            salario_base = salario_diario * dias_del_mes

            ' The ISPT left on tmp_DatosCalculo, divided by the base, becomes an effective rate:
            ' an ISPT of 1120 on 11200 gives 0.1.
            tmp_DatosCalculo.CalculoReglamento113_(salario_base)
            ' This is ISPT as a fraction of the monthly base. With a daily salary of zero the
            ' rate stays 0, so 51C is 0.
            If salario_base <> 0 Then tmp_PorcISPT = tmp_DatosCalculo.ISPT / salario_base

            '3- APLICAR APORTACION A 51C
            tmp_perc51C = tmp_cjto("PGR3").Total
            ' Example: a PGR3 of 2000 gives 200. This overwrites 51C Total, and if
            ' d_51C_AJUSTE_CREDITO_ runs afterwards on an uncaptured 51C it adds pending saldos on
            ' top of this value.
            tmp_cjto("51C").Total = tmp_perc51C * tmp_PorcISPT

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim tmp_CJTO_CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try
            tmp_CJTO_CONCEPTOS = mCONCEPTOS

            '8008
            If tmp_CJTO_CONCEPTOS("51D").Capturado Then
                If tmp_CJTO_CONCEPTOS("51D").Cap1 <> 0 Then
                    ' A negative Cap1 goes to 890Z as a positive amount (-250 becomes 250); a
                    ' positive Cap1 goes to 590Z unchanged.
                    If tmp_CJTO_CONCEPTOS("51D").Cap1 < 0 Then
                        tmp_CJTO_CONCEPTOS("890Z").Total = tmp_CJTO_CONCEPTOS("51D").Cap1 * -1
                    ElseIf tmp_CJTO_CONCEPTOS("51D").Cap1 > 0 Then
                        tmp_CJTO_CONCEPTOS("590Z").Total = tmp_CJTO_CONCEPTOS("51D").Cap1
                    End If
                End If
                ' Clearing every 51D field and Capturado moves the captured amount rather than
                ' copying it: a second call finds nothing captured and writes nothing.
                tmp_CJTO_CONCEPTOS("51D").Cap1 = 0
                tmp_CJTO_CONCEPTOS("51D").Cap2 = 0
                tmp_CJTO_CONCEPTOS("51D").Cap3 = 0
                tmp_CJTO_CONCEPTOS("51D").Total = 0
                tmp_CJTO_CONCEPTOS("51D").Exento = 0
                tmp_CJTO_CONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim tmp_cjto As CLS_COLLECTION_CONCEPTOS

        Try

            tmp_cjto = mCONCEPTOS

            ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3. When all three are 0,
            ' Total keeps what it already held, such as the sum written by d_51x_REGLAMENTO_86_.
            If tmp_cjto("51B").Cap1 <> 0 Then

                tmp_cjto("51B").Total = tmp_cjto("51B").Cap1

            ElseIf tmp_cjto("51B").Cap2 <> 0 Then
                tmp_cjto("51B").Total = tmp_cjto("51B").Cap2
            ElseIf tmp_cjto("51B").Cap3 <> 0 Then
                tmp_cjto("51B").Total = tmp_cjto("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Aplica Aguinaldo para cancelar el Subsidio Efectivamente Pagado,                        
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '7465
        'Def1: PAra la previsión 51C se deberá extraer informaciòn de la tabla kardex_SALDOS
        '- Los registros que se encuentren en 51C deberán de sumarse al agui anual y anotar el saldo que 
        'quede pendiente.
        'El saldo pendiente se debe de seguir hasta que el primer mes lo pague.

        Dim tmpSaldos As CLS_SALDOS
        Dim tmp_neto As Double
        Try

            ' A captured 51C sets Total to Cap1, or to 0 when Cap1 is 0, and ignores the saldos.
            If mCONCEPTOS("51C").Capturado Then

                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1

                    '8225
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                '8225 
                For Each tmpSaldos In mSALDOS
                    ' Each pending 51C saldo is collected up to its Descuento, where neto = Saldo
                    ' - Descuento.
                    If tmpSaldos.ClaveConcepto = "51C" Then
                        tmp_neto = tmpSaldos.Saldo - tmpSaldos.Descuento
                        ' If Saldo exceeds Descuento, the Descuento is added and the rest stays
                        ' pending: a Saldo of 1000 with a Descuento of 300 adds 300 and leaves
                        ' 700. Otherwise the whole Saldo is added and nothing remains: 200 against
                        ' 300 adds 200 and leaves 0. Total accumulates from its existing value,
                        ' but Saldo is assigned, so with several records it holds only the last
                        ' remainder.
                        mCONCEPTOS("51C").Total += IIf(tmp_neto > 0, tmpSaldos.Descuento, tmpSaldos.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(tmp_neto > 0, tmp_neto, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Basada en recibo de ROYAL

        Dim tmp_cjto As CLS_COLLECTION_CONCEPTOS
        ' Computes concept 52 as five daily parts on SueldoIntegrado, using rates from the newest
        ' applicable dbPORCIMSS row, unless a capture or a low salary decides the total first.
        Dim tmp_trab As CLS_TRABAJADORc


        Dim tmp_RowEnf As DataRow()
        Dim tmp_RowV As DataRow
        Dim porc_ivt_311 As Double
        Dim porc_crpt_301 As Double
        Dim porc_cvt_307 As Double
        Dim porc_cpt_310 As Double
        Dim porc_pdt_306 As Double

        Dim tmp_Base_IMSS_MENOSR_annioactual As Double
        Dim Base_IMSS_VIGEN_PEND As Double
        Dim Base_IMSS_Vacaciones As Double
        Dim Base_IMSS_Amedias_VIGEN_PEND As Double
        Dim Base_IMSS_MENOSR_annioanterior As Double
        Dim UMADiario As Double
        '--------------------------------------------------------
        '--------------------------------------------------------
        Dim tmpDiasVigente_Pendiente As Double
        Dim tmpDiasVigente_A_Medias As Double
        Dim tmp_Pat_Prestaciones As Double
        Dim tmpPat_CV As Integer
        Dim tmpPorc_Enfer As Integer
        Dim Pat_Pres_Dinero As Double
        Dim tmp_Pat_Economico As Double
        Dim tmp_Pat_Riest As Double
        Dim tmpBaseRetiro As Double
        Dim tmp_Total52A As Double = 0
        Try
            tmp_cjto = mCONCEPTOS
            tmp_trab = mTRABAJADOR

            ' The parts below are capped at multiples of this daily amount: UMA_Diario when
            ' concept 52 has AplicaUma "SI", otherwise SalarioMinimoDf.
            UMADiario = IIf(tmp_cjto("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' A nonzero Cap1, Cap2 or Cap3 is taken as the total in that priority, without
            ' checking Capturado, and 52A is left as is.
            If tmp_cjto("52").Cap1 <> 0 Then
                tmp_cjto("52").Total = tmp_cjto("52").Cap1

            ElseIf tmp_cjto("52").Cap2 <> 0 Then
                tmp_cjto("52").Total = tmp_cjto("52").Cap2

            ElseIf tmp_cjto("52").Cap3 <> 0 Then
                tmp_cjto("52").Total = tmp_cjto("52").Cap3

                '3349
                '3.-Nota: Caso de no sobrepasar el SM, ya sea porque esta en un periodo DESCANSO/  Sin alguna incidencia  u otra
                'esta sera la siguiente formula para considerar este Caso.
            ElseIf tmp_cjto("01").Total > 0 Then
                '52 = 52A=0
                If tmp_trab.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    ' The calculation runs only when the 01 total is positive; otherwise, with no
                    ' capture, 52 keeps its earlier Total. If SueldoIntegrado is below
                    ' SalarioMinimoDf * 1.0452, both 52 and 52A are zeroed.
                    tmp_cjto("52").Total = 0
                    tmp_cjto("52A").Total = 0
                Else
                    'El salario Integrado se debe a que hubo algun Incremento
                    Base_IMSS_Vacaciones = ((tmp_cjto("DVAC").Total * tmp_cjto("21").Total) + tmp_cjto("30").Total) / 365
                    tmp_Total52A = tmp_cjto("10").Total + tmp_cjto("19").Total + tmp_cjto("18").Total + tmp_cjto("17").Total + tmp_cjto("45").Total
                    Base_IMSS_Amedias_VIGEN_PEND = tmp_Total52A / tmp_trab.DiasTrabajados

                    '------------VERIFICADO-------------'
                    Base_IMSS_VIGEN_PEND = tmp_trab.SueldoIntegrado
                    '----------------------------------'

                    '------------------------------------------------------------------------------------------
                    'Bloque de obtencion de porcentajes 

                    tmp_RowEnf = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                    ' Rows dated on or before FechaFinal are sorted newest first, so row 0 holds
                    ' the rates in force at the end of the period. With no such row every
                    ' percentage stays 0, and so does every part.
                    If tmp_RowEnf.Length > 0 Then
                        tmp_RowV = tmp_RowEnf(0)
                        ' A null column reads as 0, which zeroes the part that uses it.
                        porc_cpt_310 = IIf(Not IsDBNull(tmp_RowV.Item("cpt")), tmp_RowV.Item("cpt"), 0)
                        porc_pdt_306 = IIf(Not IsDBNull(tmp_RowV.Item("pdt")), tmp_RowV.Item("pdt"), 0)
                        porc_crpt_301 = IIf(Not IsDBNull(tmp_RowV.Item("crpt")), tmp_RowV.Item("crpt"), 0)
                        porc_ivt_311 = IIf(Not IsDBNull(tmp_RowV.Item("ivt")), tmp_RowV.Item("ivt"), 0)
                        porc_cvt_307 = IIf(Not IsDBNull(tmp_RowV.Item("cvt")), tmp_RowV.Item("cvt"), 0)

                        ' cvst and ivst are stored in Integer variables, so any fraction is
                        ' rounded. They serve as the multiples of UMADiario that cap the base
                        ' below.
                        tmpPorc_Enfer = IIf(Not IsDBNull(tmp_RowV.Item("cvst")), tmp_RowV.Item("cvst"), 0)
                        tmpPat_CV = IIf(Not IsDBNull(tmp_RowV.Item("ivst")), tmp_RowV.Item("ivst"), 0)
                    End If
                    '----------------------------------------------------------------------------------------

                    tmpDiasVigente_Pendiente = tmp_cjto("DVIG").Total + tmp_cjto("DPEND").Total + tmp_cjto("DVAC").Total + tmp_cjto("DPXP").Total
                    ' Every part below is a daily amount times tmpDiasVigente_Pendiente, the sum
                    ' of the DVIG, DPEND, DVAC and DPXP totals.
                    tmpDiasVigente_A_Medias = tmp_cjto("DAUS").Total
                    tmp_Base_IMSS_MENOSR_annioactual = tmpDiasVigente_Pendiente - tmpDiasVigente_A_Medias
                    tmp_Base_IMSS_MENOSR_annioactual = IIf(tmp_Base_IMSS_MENOSR_annioactual < 0, 0, tmp_Base_IMSS_MENOSR_annioactual)



                    Base_IMSS_MENOSR_annioanterior = tmp_cjto("DINCAP").Total

                    '----------------------------------------------------------------------------------------------
                    'I) EAPD Otros RCV + EEUMA
                    Pat_Pres_Dinero = (Base_IMSS_VIGEN_PEND - (UMADiario * 3)) * (porc_cpt_310 / 100) * tmpDiasVigente_Pendiente
                    ' Only the excess of SueldoIntegrado over three times UMADiario is charged: a
                    ' SueldoIntegrado of 600, UMADiario of 100 and cpt of 1.1 over 30 days give
                    ' 300 * 0.011 * 30 = 99. Below three times UMADiario the result would be
                    ' negative, hence the floor at 0.
                    If Pat_Pres_Dinero < 0 Then Pat_Pres_Dinero = 0

                    'J) EADOI Otros RCV + EEUMA
                    tmp_Pat_Prestaciones = Base_IMSS_VIGEN_PEND * (porc_pdt_306 / 100) * tmpDiasVigente_Pendiente

                    'K) RCV Retiro 2/ Otros RCV + EEUMA
                    tmp_Pat_Riest = Base_IMSS_VIGEN_PEND * (porc_crpt_301 / 100) * tmpDiasVigente_Pendiente


                    'L) RCV Cesantia y Vejez / Otros RCV + EEUMA 
                    If mTRABAJADOR.SueldoIntegrado >= tmpPat_CV * UMADiario Then
                        ' When SueldoIntegrado reaches ivst times UMADiario, the base is capped at
                        ' that product; otherwise the salary itself is used. With an ivst of 25
                        ' and UMADiario of 100 the cap is 2500, so a salary of 600 is used as is.
                        tmp_Pat_Economico = UMADiario * tmpPat_CV * (porc_ivt_311 / 100) * tmpDiasVigente_Pendiente
                    Else
                        tmp_Pat_Economico = mTRABAJADOR.SueldoIntegrado * (porc_ivt_311 / 100) * tmpDiasVigente_Pendiente
                    End If

                    ' O) Enfermedad y maternidad Cuota Íntegra  / Otros RCV + EEUMA 
                    If mTRABAJADOR.SueldoIntegrado >= tmpPorc_Enfer * UMADiario Then
                        ' The cvt part uses the same cap, with cvst as the multiple.
                        tmpBaseRetiro = UMADiario * tmpPorc_Enfer * (porc_cvt_307 / 100) * tmpDiasVigente_Pendiente
                    Else
                        tmpBaseRetiro = mTRABAJADOR.SueldoIntegrado * (porc_cvt_307 / 100) * tmpDiasVigente_Pendiente
                    End If

                    If Pat_Pres_Dinero < 0 Then Pat_Pres_Dinero = 0
                    ' 52 is the sum of the five parts, and 52A is set to 0.
                    tmp_cjto("52").Total = Pat_Pres_Dinero + tmp_Pat_Prestaciones + tmp_Pat_Riest + tmp_Pat_Economico + tmpBaseRetiro
                    tmp_cjto("52A").Total = 0

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmp_cjto As CLS_COLLECTION_CONCEPTOS
        Dim tmp_DiasVigenetePendiente, tmp_DiasVigenteAMedias, tmp_Dvac As Double

        Try
            tmp_cjto = mCONCEPTOS

            tmp_DiasVigenetePendiente = tmp_cjto("DVIG").Total
            tmp_Dvac = tmp_cjto("DVAC").Total
            tmp_DiasVigenteAMedias = tmp_cjto("DPEND").Total

            ' A captured 53 with a nonzero Cap1 sets both 53 and 45 to Cap1; a captured 53 with a
            ' Cap1 of 0 changes nothing.
            If tmp_cjto("53").Capturado Then
                If tmp_cjto("53").Cap1 <> 0 Then
                    tmp_cjto("53").Total = tmp_cjto("53").Cap1
                    tmp_cjto("45").Total = tmp_cjto("53").Cap1
                    '3589
                End If
            ElseIf tmp_cjto("45").Total > 0 Then
                ' When 53 is not captured, it takes 45 minus 1, while d_53A_VALES_DESPENSA_ sets
                ' an uncaptured 53A to 1 when 45 is positive, so a 45 of 800 splits into 799 and
                ' 1.
                tmp_cjto("53").Total = tmp_cjto("45").Total - 1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    Public Function d_53A_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmp_cjto As CLS_COLLECTION_CONCEPTOS
        Dim tmp_DiasVigenetePendiente, tmp_DiasVigenteAMedias, tmp_Dvac As Double

        Try
            tmp_cjto = mCONCEPTOS

            tmp_DiasVigenetePendiente = tmp_cjto("DVIG").Total
            tmp_Dvac = tmp_cjto("DVAC").Total
            tmp_DiasVigenteAMedias = tmp_cjto("DPEND").Total

            ' A captured 53A takes Cap1 even when it is 0. Because d_53_VALES_DESPENSA_ can
            ' overwrite 45, the outcome of the 45 test depends on whether that method ran first.
            If tmp_cjto("53A").Capturado Then
                tmp_cjto("53A").Total = tmp_cjto("53A").Cap1
            ElseIf tmp_cjto("45").Total > 0 Then
                tmp_cjto("53A").Total = 1
            End If


        Catch ex As Exception
            MessageBox.Show("d_53A_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Neto=Foact+RV+AI+PD, Neto a recibir=Neto - Toxp
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mANUALES"></param>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Revisado 2101
        Dim tmp_cjto As CLS_COLLECTION_CONCEPTOS
        Try

            tmp_cjto = mCONCEPTOS

            ' A captured 54 with a nonzero Cap1 gives both 54 and 54A that value; a captured 54
            ' with a Cap1 of 0 leaves both untouched.
            If tmp_cjto("54").Capturado Then
                If tmp_cjto("54").Cap1 <> 0 Then
                    tmp_cjto("54").Total = tmp_cjto("54").Cap1
                    'Cantidad
                    tmp_cjto("54A").Total = tmp_cjto("54").Cap1
                End If
            Else
                ' When 54 is not captured, 54 and 54A both copy whatever the 42 total holds at the
                ' time of the call.
                tmp_cjto("54").Total = tmp_cjto("42").Total
                'Cantidad
                tmp_cjto("54A").Total = tmp_cjto("42").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'ABRIL

        Try

            ' Only a captured 54B is touched: Total becomes Cap1, or 0 when Cap1 is 0. An
            ' uncaptured 54B keeps its Total.
            If mCONCEPTOS("54B").Capturado Then
                If mCONCEPTOS("54B").Cap1 <> 0 Then
                    mCONCEPTOS("54B").Total = mCONCEPTOS("54B").Cap1
                Else
                    mCONCEPTOS("54B").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Reporte al mes de Diciembre con proxima fecha de Salida
        'Pago de FA al siguiente mes   Ej. Ene / Febrero
        Try

            ' The rule is the same as for 54B: a captured 54C gets Cap1 or 0, and an uncaptured
            ' one is left alone.
            If mCONCEPTOS("54C").Capturado Then
                If mCONCEPTOS("54C").Cap1 <> 0 Then
                    mCONCEPTOS("54C").Total = mCONCEPTOS("54C").Cap1
                Else
                    mCONCEPTOS("54C").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " + ex.Message)
        End Try
    End Function
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tmp_CJTO_CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            tmp_CJTO_CONCEPTOS = mCONCEPTOS

            ' A captured 55 takes Cap1 directly, even when Cap1 is 0.
            If tmp_CJTO_CONCEPTOS("55").Capturado Then
                tmp_CJTO_CONCEPTOS("55").Total = tmp_CJTO_CONCEPTOS("55").Cap1
            Else
                ' LoadKardexBasico runs on the worker before CalculaPensionAlimenticia receives
                ' the company, worker, payroll type and period keys, the PERC, 51, 51A and 52
                ' totals, six zeros, and NOGR. The result therefore reflects whatever earlier
                ' methods left in those totals, including zeros from a special period.
                mTRABAJADOR.LoadKardexBasico()
                'Salario vigente menos la pension
                tmp_CJTO_CONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, tmp_CJTO_CONCEPTOS("PERC").Total, tmp_CJTO_CONCEPTOS("51").Total, tmp_CJTO_CONCEPTOS("51A").Total, tmp_CJTO_CONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, tmp_CJTO_CONCEPTOS("NOGR").Total)
            End If


        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function
End Class
