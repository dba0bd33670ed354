' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a concepts collection keyed by string codes such as "45", "PGR1", "IMP1" and "51". The
' perception formulas add their taxable part to the PGR1 accumulator and their exempt part to
' EXEN, and the tax methods read PGR1, so the perceptions must run before the tax calculation in
' each period. A captured value overrides most computed totals: the first nonzero of Cap1, Cap2
' and Cap3 wins, and if all are zero the computed or previous Total is kept. Every method catches
' its own exceptions and shows a message box, so the run continues with whatever totals were
' written before the failure.
Imports System.Windows.Forms

Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO

#Region " ALCANCE "

#End Region

#Region " COMPLEMENTO NOMINA "

#Region " CONCEPTOS GENERADORES DE SALDOS "

#Region "Otras Empresas"

#Region " FORMULAS DE CALCULO "

    ''' <summary>
    ''' When 43A is captured, its Total is the first nonzero of Cap1, Cap2 and Cap3, or 0. Otherwise
    ''' it is the annual accumulation of concept 54 minus half of the current Total of concept 71.
    ''' For example, 12000 accumulated and a 71 total of 3000 give 10500. Concept 71 must therefore
    ''' already hold its Total for the period.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            System.Windows.Forms.MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the voucher amount for concept 45, limits it to a ceiling based on the minimum wage,
    ''' and rounds it to whole units. It then splits the amount into an exempt part (EX49) and a
    ''' taxed part. The exempt part is added to EXEN and the taxed part to PGR1, so this method has
    ''' to run before the tax methods that read PGR1.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCOL As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrabajados As Integer
        Dim oTRAB As CLS_TRABAJADORc
        Dim oPER As CLS_PERIODO

        Try
            oPER = mPERIODO
            oTRAB = mTRABAJADOR
            mCOL = mCONCEPTOS


            ' The days basis adds the current, vacation and concept 02 totals. The same basis
            ' drives both the computed voucher and the exempt limit further down.
            DiasTrabajados = mCOL("DVIG").Total + mCOL("DVAC").Total + mCOL("02").Total
            Dim dblSalMin As Double = GetSalarioMinimo_(oTRAB, oPER)
            Dim dblMontoMaximo As Double
            Dim dblSmMens As Double


            ' The ceiling is the minimum wage times 15.2, rounded to whole units. For example, a
            ' minimum wage of 100 gives a ceiling of 1520. Captured amounts are held to this
            ' ceiling too.
            dblSmMens = dblSalMin * 15.2
            dblMontoMaximo = dblSmMens
            dblMontoMaximo = Math.Round(dblMontoMaximo, 0)
            Dim dblVales As Double
            Dim dblFactor As Double
            ' A captured 45 uses only Cap1, and Cap2 and Cap3 are ignored here.
            If mCOL("45").Capturado Then
                dblVales = mCOL("45").Cap1
            Else
                ' The first character of the trimmed worker type chooses the factor. "S" uses
                ' ValesDespensaSp, and any other value, including an empty type, uses
                ' ValesDespensaCp.
                If Mid(oTRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                    dblFactor = gPARAMS02.ValesDespensaSp
                Else
                    dblFactor = gPARAMS02.ValesDespensaCp
                End If

                ' For example, a daily wage of 300 over 15 days with a factor of 0.1 gives 450.
                dblVales = oTRAB.SueldoDiario * DiasTrabajados * dblFactor
            End If

            If dblVales > dblMontoMaximo Then
                dblVales = dblMontoMaximo
            End If
            'Art. 8 No constituye fondo de ahorro,
            'la cantidad que se genere por este concepto,
            'se graba el exceso de 1 salario minimo
            '------------------------------------
            If dblVales - Fix(CDec(dblVales)) > 0.5 Then
                dblVales = Fix(CDec(dblVales)) + 1
            Else
                dblVales = Fix(CDec(dblVales))
            End If

            mCOL("45").Total = dblVales

            ' The ceiling variable is reused as the exempt limit: the minimum wage times the days.
            ' With 100 and 15 days the limit is 1500, so a voucher of 450 is fully exempt and adds
            ' nothing to PGR1.
            dblMontoMaximo = dblSalMin * DiasTrabajados
            Dim dblExento As Double
            dblExento = IIf(mCOL("45").Total <= dblMontoMaximo, mCOL("45").Total, dblMontoMaximo)
            mCOL("EX49").Total = dblExento

            ' Both accumulators use +=, so running this method twice in one period counts the
            ' voucher twice.
            mCOL("EXEN").Total += mCOL("EX49").Total
            mCOL("PGR1").Total += mCOL("45").Total - mCOL("EX49").Total
            ' The exempt amount from 45 is also written to concept 49, whose taxed part is its own
            ' Total minus that amount.
            mCOL("49").Exento = dblExento
            mCOL("49").Gravado = mCOL("49").Total - mCOL("49").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_45_VALES_DESPENSA_ (" & oTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Cap1 is taken as a count of days and paid at 0.4 of the daily wage, so 3 days at 300 give
    ''' 360. Cap2 and Cap3 are taken as amounts. If all three are zero, the earlier Total stays. The
    ''' whole Total is added to PGR1 and marked as fully taxed.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If

                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero capture as the adjustment amount, or keeps the earlier Total if all
    ''' are zero. The adjustment is added in full to PGR1 and is fully taxed.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region " FORMULAS DE DEDUCCION "

#End Region

#End Region

#End Region

#Region " ISR "

#Region "Calculo"
    ''' <summary>
    ''' Estimates the tax for concept 31 by spreading its taxed part over a month. It compares the
    ''' tax on the monthly wage with the tax on the wage plus that spread, and applies the resulting
    ''' marginal rate to the whole taxed amount. The result always overwrites 51B, and is 0 unless
    ''' concept 31 has Reglamento 86.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCOL As CLS_COLLECTION_CONCEPTOS
        Dim DiasPeriodo As Integer
        Dim SueldoDiario As Double
        Dim GravableMensual As Double
        Dim Gravable51x1 As Double
        Dim Proy51x As Double
        Dim Reglamento86Anterior As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Reglamento86Proy As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Reglamento86Actual As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Diferencia As Double
        Dim ImpxDil As Double
        Dim RetencionProyectada As Double
        Try

            oCOL = mCONCEPTOS
            ' The month length of the period's start date, from 28 to 31, sets the monthly wage
            ' used as the base.
            DiasPeriodo = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            SueldoDiario = mTRABAJADOR.SueldoDiario
            GravableMensual = (SueldoDiario * DiasPeriodo)

            'obtengo la reteccion con el gravabe anterior
            Reglamento86Anterior.CalculoReglamento113_(GravableMensual)
            If oCOL("31").Reglamento = 86 Then
                Gravable51x1 = oCOL("31").Total - oCOL("EX31").Total
                ' Because the retention equals the taxed amount times the difference divided by
                ' the spread, it reduces to the tax difference times 365/30.4. For example, a
                ' difference of 50 gives about 600.33, whatever the taxed amount is.
                Proy51x = (Gravable51x1 / 365) * 30.4
                GravableMensual += Proy51x
                Reglamento86Proy.CalculoReglamento113_(GravableMensual)
                Diferencia = Reglamento86Proy.ISPT - Reglamento86Anterior.ISPT
                ' A zero taxed amount makes the spread zero, so the division is skipped and the
                ' retention is 0.
                If Proy51x <> 0 Then
                    ImpxDil = Diferencia / Proy51x
                    RetencionProyectada = Gravable51x1 * ImpxDil
                Else
                    RetencionProyectada = 0
                End If
            Else
                RetencionProyectada = 0
            End If
            oCOL("51B").Total = RetencionProyectada
        Catch ex As Exception
            MessageBox.Show("CLS_SYVILIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes tax and subsidy on PGR1 from the table named by the period's Tabla_Ispt. A positive
    ''' net goes to 51 and a negative net to 51A. Captures then override either one. The 51A capture
    ''' is checked last, so when both are captured 51A wins and 51 is set to 0.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dblGravado51 As Double
        Dim dblTotal51 As Double
        Dim dblMontoIsr As Double = 0
        Dim dblSubsidio As Double = 0
        Dim oTRAB As CLS_TRABAJADORc
        Dim oCOL As CLS_COLLECTION_CONCEPTOS

        Try

            oTRAB = mTRABAJADOR
            oCOL = mCONCEPTOS

            dblGravado51 = oCOL("PGR1").Total

            dblMontoIsr = 0
            dblSubsidio = 0

            ' When PGR1 is zero or negative, no table is consulted, and IMP1 and CRED both become
            ' 0.
            If dblGravado51 > 0 Then
                dblMontoIsr = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, dblGravado51)
                dblSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, dblGravado51)
            End If

            ' A Modo_Operacion starting with "C" removes the subsidy, so the tax is applied
            ' without reduction.
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "C" Then
                dblSubsidio = 0
            End If

            oCOL("IMP1").Total = dblMontoIsr
            oCOL("CRED").Total = dblSubsidio

            dblTotal51 = oCOL("IMP1").Total - oCOL("CRED").Total

            ' For example, IMP1 500 with CRED 200 gives 51 = 300. IMP1 100 with CRED 250 gives 51A
            ' = -150, which is stored as a negative value. A net of exactly zero leaves both 51
            ' and 51A as they were.
            If dblTotal51 > 0 Then
                oCOL("51").Total = dblTotal51
                oCOL("51A").Total = 0
            ElseIf dblTotal51 < 0 Then
                oCOL("51").Total = 0
                oCOL("51A").Total = dblTotal51
            End If

            If oCOL("51").Capturado Then
                oCOL("51A").Total = 0

                If oCOL("51").Cap1 <> 0 Then
                    oCOL("51").Total = oCOL("51").Cap1
                ElseIf oCOL("51").Cap2 <> 0 Then
                    oCOL("51").Total = oCOL("51").Cap2
                ElseIf oCOL("51").Cap3 <> 0 Then
                    oCOL("51").Total = oCOL("51").Cap3
                End If

            End If

            If oCOL("51A").Capturado Then
                oCOL("51").Total = 0

                If oCOL("51A").Cap1 <> 0 Then
                    oCOL("51A").Total = oCOL("51A").Cap1
                ElseIf oCOL("51A").Cap2 <> 0 Then
                    oCOL("51A").Total = oCOL("51A").Cap2
                ElseIf oCOL("51A").Cap3 <> 0 Then
                    oCOL("51A").Total = oCOL("51A").Cap3
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & oTRAB.Clave.Trim() & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Projects a monthly taxable base from PGR1 and the days worked, reads the tax row (table 113)
    ''' and the subsidy row (table 115) for that base, and prorates both back to the days. After the
    ''' first month of the year it uses cumulative figures and subtracts the amounts already
    ''' withheld. The net result is split into 51, 51A and, when the tax comes out negative, 800.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        '---------------------------------------------------------------------------------------------------
        Dim dblTotalDias As Double
        Dim dblTotalDiasAnt As Double
        Dim dblBase As Double
        Dim dblPorciento As Double
        Dim dblLimiteInferior As Double
        Dim oTRAB As CLS_TRABAJADORc
        Dim oCOL As CLS_COLLECTION_CONCEPTOS
        Dim dblProcentaje As Double
        Dim dblTotal51 As Double
        Dim dblTotal51B As Double

        '---------------------------------------------------------------------------------------------------
        Try

            oTRAB = mTRABAJADOR
            oCOL = mCONCEPTOS

            'Proceso del impuesto
            '=============================================================
            dblTotalDias = oCOL("DVIG").Total + oCOL("DVAC").Total + oCOL("DPEND").Total
            ' Days from earlier months come from the monthly accumulations of the same three day
            ' concepts.
            dblTotalDiasAnt = mANUALES("DVIG").AcumuladoMensual + _
                              mANUALES("DPEND").AcumuladoMensual + _
                              mANUALES("DVAC").AcumuladoMensual

            ' In the first month, PGR1 3000 over 15 days gives a base of 3000/15*30.4166 =
            ' 6083.32. In later months, 3000 plus an accumulated 3000 over 15+15 days gives the
            ' same base. With zero days the base is 0.
            If mPERIODO.IsMesInicio Then
                If dblTotalDias > 0 Then
                    dblBase = (oCOL("PGR1").Total / dblTotalDias) * 30.4166
                Else
                    dblBase = 0
                End If

            Else
                dblBase = oCOL("PGR1").Total + mANUALES("PGR1").AcumuladoMensual
                If dblTotalDias + dblTotalDiasAnt <> 0 Then
                    dblBase = dblBase / (dblTotalDias + dblTotalDiasAnt)
                    dblBase = dblBase * 30.4166
                Else
                    dblBase = 0
                End If

            End If

            ' A capture on PGR1 replaces its Total and recomputes the base from the current
            ' period's days only, even in later months.
            If oCOL("PGR1").Cap1 <> 0 Then
                oCOL("PGR1").Total = oCOL("PGR1").Cap1
                dblBase = (oCOL("PGR1").Total / dblTotalDias) * 30.4166
            ElseIf oCOL("PGR1").Cap2 <> 0 Then
                oCOL("PGR1").Total = oCOL("PGR1").Cap2
                dblBase = (oCOL("PGR1").Total / dblTotalDias) * 30.4166
            ElseIf oCOL("PGR1").Cap3 <> 0 Then
                oCOL("PGR1").Total = oCOL("PGR1").Cap3
                dblBase = (oCOL("PGR1").Total / dblTotalDias) * 30.4166
            End If

            '----------------- Calculo impuesto ------------------------
            ' Busca El ISR Mensual
            Dim oTAB51 As CLS_TABLAS_IMPUESTOS
            ' The row matched by the monthly base supplies the lower limit, the rate on the excess
            ' and the fixed fee used below.
            oTAB51 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblBase)

            CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblBase)

            '----------------- Buscar Subsidio-------------------------------
            Dim oTAB51Cred As CLS_TABLAS_IMPUESTOS
            ' Only the fixed fee of the subsidy row is used.
            oTAB51Cred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblBase)

            dblLimiteInferior = oTAB51.LimiteInferior
            dblPorciento = oTAB51.Excedente
            dblProcentaje = dblPorciento / 100
            ' For example, a base of 6083.32 with lower limit 5000, a rate of 10 and a fixed fee
            ' of 300 gives a monthly tax of 1083.32*0.10+300 = 408.33.
            dblTotal51B = (dblBase - dblLimiteInferior) * dblProcentaje + oTAB51.CuotaFija            ' baso en el mensual


            ' The monthly tax is turned into a daily figure and multiplied by the days. In the
            ' first month, 408.33 over 15 days gives about 201.37. Later it is multiplied by 30
            ' cumulative days, about 402.74, and the accumulated IMP1 (say 200) is subtracted,
            ' leaving 202.74.
            If mPERIODO.IsMesInicio Then
                'Aplica 100% del IMP1
                oCOL("IMP1").Total = (dblTotal51B / 30.4166) * dblTotalDias

            Else

                'Aplica solo el resultante restandose los acumulados
                oCOL("IMP1").Total = (dblTotal51B / 30.4166) * (dblTotalDias + dblTotalDiasAnt) - _
                                                               mANUALES("IMP1").AcumuladoMensual           ' diario

            End If


            ' A captured IMP1 replaces the prorated tax before the subsidy is netted against it.
            If oCOL("IMP1").Capturado Then
                If oCOL("IMP1").Cap1 <> 0 Then
                    oCOL("IMP1").Total = oCOL("IMP1").Cap1
                ElseIf oCOL("IMP1").Cap2 <> 0 Then
                    oCOL("IMP1").Total = oCOL("IMP1").Cap2
                ElseIf oCOL("IMP1").Cap3 <> 0 Then
                    oCOL("IMP1").Total = oCOL("IMP1").Cap3
                End If
            End If

            ' SUBS and SUBN are reset on every run, so values from an earlier run do not carry
            ' over.
            oCOL("SUBS").Total = 0
            oCOL("SUBN").Total = 0
            ' ------------------ Calculo de subsidio --------------------
            Dim dblCred As Double

            ' The subsidy is prorated the same way as the tax, cumulatively after the first month.
            dblCred = oTAB51Cred.CuotaFija
            If mPERIODO.IsMesInicio Then
                oCOL("CRED").Total = (dblCred / 30.4166) * dblTotalDias
            Else
                oCOL("CRED").Total = (dblCred / 30.4166) * (dblTotalDias + dblTotalDiasAnt) - _
                                                           mANUALES("CRED").AcumuladoMensual
            End If

            ' Any nonzero capture on CRED replaces the subsidy, without checking Capturado.
            If oCOL("CRED").Cap1 <> 0 Then
                oCOL("CRED").Total = oCOL("CRED").Cap1
            ElseIf oCOL("CRED").Cap2 <> 0 Then
                oCOL("CRED").Total = oCOL("CRED").Cap2
            ElseIf oCOL("CRED").Cap3 <> 0 Then
                oCOL("CRED").Total = oCOL("CRED").Cap3
            End If

            dblTotal51 = oCOL("IMP1").Total - oCOL("CRED").Total

            ' Unlike the table-based method, a net of zero is written as 0 to both 51 and 51A.
            If dblTotal51 > 0 Then
                oCOL("51").Total = dblTotal51
                oCOL("51A").Total = 0
            Else
                oCOL("51").Total = 0
                oCOL("51A").Total = dblTotal51
            End If

            ' A negative IMP1, meaning more was withheld earlier than the cumulative tax now due,
            ' moves to 800 as a positive amount. For example, -50 becomes 50, and 51 and 51A are
            ' set to 0.
            If oCOL("IMP1").Total < 0 Then
                oCOL("800").Total = oCOL("IMP1").Total * -1
                oCOL("51").Total = 0
                oCOL("51A").Total = 0
            End If

            ' Captures on 51 and 51A are applied independently here, so both can end up nonzero.
            ' The 51A override does not require Capturado.
            If oCOL("51").Capturado Then
                If oCOL("51").Cap1 <> 0 Then
                    oCOL("51").Total = oCOL("51").Cap1
                ElseIf oCOL("51").Cap2 <> 0 Then
                    oCOL("51").Total = oCOL("51").Cap2
                ElseIf oCOL("51").Cap3 <> 0 Then
                    oCOL("51").Total = oCOL("51").Cap3
                End If
            End If

            If oCOL("51A").Cap1 <> 0 Then
                oCOL("51A").Total = oCOL("51A").Cap1
            ElseIf oCOL("51A").Cap2 <> 0 Then
                oCOL("51A").Total = oCOL("51A").Cap2
            ElseIf oCOL("51A").Cap3 <> 0 Then
                oCOL("51A").Total = oCOL("51A").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & oTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Builds 51B from two parts. The first is for concept 30, taken from a capture on 51B or 51D
    ''' if one exists, otherwise projected. The second is for concept 21, always projected. Each
    ''' part applies only when its concept has Reglamento 86. Both projections use a fixed 30-day
    ''' month and the tax on 30 days of wage as the baseline.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCOL As CLS_COLLECTION_CONCEPTOS
        Dim DiasPeriodo As Integer
        Dim SueldoDiario As Double
        Dim GravableMensual As Double
        Dim Gravable51x1 As Double
        Dim Proy51x As Double
        Dim Reglamento86Anterior As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Reglamento86Actual As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Reglamento86Proy As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim Diferencia As Double
        Dim ImpxDil As Double
        Dim RetencionProyectada As Double
        Dim Retencion As Double
        Dim Retencion50 As Double
        Try

            oCOL = mCONCEPTOS
            DiasPeriodo = 30
            SueldoDiario = mTRABAJADOR.SueldoDiario
            GravableMensual = (SueldoDiario * DiasPeriodo)

            'obtengo la reteccion con el gravabe anterior
            Reglamento86Anterior.CalculoReglamento113_(GravableMensual)
            If oCOL("30").Reglamento = 86 Then
                ' A captured 51B takes priority over a captured 51D, and only Cap1 is read, even
                ' when it is zero.
                If oCOL("51B").Capturado Then
                    Retencion50 = oCOL("51B").Cap1
                ElseIf oCOL("51D").Capturado Then
                    Retencion50 = oCOL("51D").Cap1
                Else
                    Gravable51x1 = oCOL("30").Total - oCOL("EX30").Total
                    ' For example, a total of 5000 with 1500 exempt leaves 3500 taxed, spread as
                    ' 3500/365*30 = 287.67. A tax difference of 40 then gives 3500*40/287.67 =
                    ' 486.67, which equals 40*365/30.
                    Proy51x = (Gravable51x1 / 365) * (DiasPeriodo) 'Proyecto a un año la diferencia de gravable
                    Reglamento86Actual.CalculoReglamento113_(GravableMensual + Proy51x)
                    Diferencia = Reglamento86Actual.ISPT - Reglamento86Anterior.ISPT 'diferencia de ret.anterior y proyeccion 
                    If Proy51x <> 0 Then
                        ImpxDil = Diferencia / Proy51x 'impuesto por dia
                        RetencionProyectada = Gravable51x1 * ImpxDil 'ret x numero de dias
                    Else
                        RetencionProyectada = 0
                    End If
                    Retencion50 = RetencionProyectada
                End If
            Else
                Retencion50 = 0
            End If
            '################# termina calculo 50 ##########################

            '################################ calculo 20 ###################
            If oCOL("21").Reglamento = 86 Then
                ' The taxed amount and spread variables are reused for concept 21, so the concept
                ' 30 values are no longer held past this point.
                Gravable51x1 = oCOL("21").Total - oCOL("EX21").Total
                Proy51x = (Gravable51x1 / 365) * (DiasPeriodo) 'Proyecto a un año la diferencia de gravable
                Reglamento86Proy.CalculoReglamento113_(GravableMensual + Proy51x)
                Diferencia = Reglamento86Proy.ISPT - Reglamento86Anterior.ISPT 'diferencia de ret.anterior y proyeccion 
                If Proy51x <> 0 Then
                    ImpxDil = Diferencia / Proy51x 'impuesto por dia
                    RetencionProyectada = Gravable51x1 * ImpxDil 'ret x numero de dias
                Else
                    RetencionProyectada = 0
                End If
                Retencion = RetencionProyectada
            Else
                Retencion = 0
            End If
            ' 51B is overwritten with the sum, not added to.
            oCOL("51B").Total = Retencion50 + Retencion
            ' In a period with IsEspecial true and IsEspecial2 false, the ordinary tax concepts
            ' are cleared. This only lasts if the method runs after the methods that set IMP1,
            ' CRED, 51 and 51A.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                oCOL("51A").Total = 0
                oCOL("51").Total = 0
                oCOL("IMP1").Total = 0
                oCOL("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_SYVILIA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the effective tax rate of one month's wage, from the tax computed on that wage, and
    ''' applies it to PGR3 to set 51C. For example, 300 a day over 30 days is 9000. A tax of 900
    ''' gives 0.1, so a PGR3 of 2000 yields 200. When the wage is zero or less, 51C is left
    ''' unchanged.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCOL As CLS_COLLECTION_CONCEPTOS
        Dim NumDias As Integer
        Dim Sueldo As Double
        Dim IspPeriodo As Double = 0

        Dim ImpuestoGravado1 As Double
        Dim Impuesto As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            oCOL = mCONCEPTOS
            NumDias = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            Sueldo = mTRABAJADOR.SueldoDiario * NumDias
            If Sueldo > 0 Then
                Impuesto.CalculoReglamento113_(Sueldo)
                IspPeriodo = Impuesto.ISPT / Sueldo
                ImpuestoGravado1 = oCOL("PGR3").Total * IspPeriodo
                oCOL("51C").Total = ImpuestoGravado1
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_SYVILIA.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " FORMULAS DE DEDUCCION "

    ''' <summary>
    ''' Acts only when 51D is captured. A zero Cap3 makes the Total equal to Cap1, and any nonzero
    ''' Cap3 sets it to 0.01. When 51D is not captured, the Total stays as it was.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("51D")
                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Any nonzero capture replaces the 51B produced by the projection methods, without checking
    ''' Capturado. To take effect it must run after them.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 51C uses Cap1, or 0 when Cap1 is zero. Otherwise the method deducts from each
    ''' pending balance for concept 51C, adding the scheduled discount while a balance remains and
    ''' the rest of the balance once it is smaller.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0.0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1

                Else
                    mCONCEPTOS("51C").Total = 0

                End If

            Else
                ' With no balance collection, the Total keeps its earlier value.
                If mSALDOS Is Nothing Then Exit Function
                Dim oSAL As CLS_SALDOS
                Dim dblSaldo As Double

                For Each oSAL In mSALDOS
                    If oSAL.ClaveConcepto = "51C" Then
                        dblSaldo = oSAL.Saldo - oSAL.Descuento
                        ' For example, a balance of 1000 with a discount of 300 adds 300 and
                        ' leaves 700. A balance of 200 with a discount of 300 adds 200 and leaves
                        ' 0. The Total accumulates across entries, but Saldo keeps only the last
                        ' matching entry's remainder.
                        mCONCEPTOS("51C").Total += IIf(dblSaldo > 0, oSAL.Descuento, oSAL.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(dblSaldo > 0, dblSaldo, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region " IMSS "

#Region " FORMULAS DE CALCULO "

    ''' <summary>
    ''' Computes the worker's IMSS contribution in concept 52 from the integrated wage, the day
    ''' totals and the most recent rate row. When the concept is captured, the first nonzero capture
    ''' is used. When the integrated wage is below 1.0452 times SalarioMinimoDf, the contribution is
    ''' 0.
    ''' </summary>
    Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim oTRAB As CLS_TRABAJADORc
            Dim oPER As CLS_PERIODO
            Dim oCOL As CLS_COLLECTION_CONCEPTOS

            oCOL = mCONCEPTOS
            oPER = mPERIODO
            oTRAB = mTRABAJADOR

            Dim SalarioMinimoDF As Double
            Dim SalMin As Double

            SalarioMinimoDF = gPARAMS02.SalarioMinimoDf
            SalMin = GetSalarioMinimo_(oTRAB, oPER)

            'IMSS
            '------------------ Calculo para el concepto IMSS Obrero -----------------------
            Dim IT, GMP, RPT, OVT, ESVT As Double
            Dim ESSP, EGMP As Integer


            ' The DVIG total is converted to an Integer, so fractional days are rounded.
            Dim DiasPer As Integer = oCOL("DVIG").Total
            Dim c As CLS_CONCEPTO

            c = mCONCEPTOS("52")

            If c.Capturado Then
                If c.Cap1 <> 0 Then
                    c.Total = c.Cap1
                    ' Only the Cap1 branch also adds the captured amount to the DVIG total.
                    mCONCEPTOS("DVIG").Total += c.Cap1
                ElseIf c.Cap2 <> 0 Then
                    c.Total = c.Cap2
                ElseIf c.Cap3 <> 0 Then
                    c.Total = c.Cap3
                Else
                    c.Total = 0
                End If
            Else
                If oTRAB.SueldoIntegrado < SalarioMinimoDF * 1.0452 Then ' Para que se necesita el SM aplica s.d.i.
                    oCOL("52").Total = 0
                Else
                    Dim DiasAniv As Double = ((oCOL("DVAC").Total * oCOL("21").Total) + oCOL("30").Total) / 365
                    Dim PrimaAntig As Double = (oCOL("10").Total + oCOL("19").Total + oCOL("18").Total + oCOL("17").Total + oCOL("45").Total) / oTRAB.DiasTrabajados
                    Dim SDI As Double = oTRAB.SueldoIntegrado

                    'Obtencion de porcentajes del IMSS desd la base de datos
                    Dim Rows() As DataRow
                    ' The rows are sorted by date, newest first, so Rows(0) is the latest row
                    ' dated no later than now. If there is no such row, every rate stays 0 and
                    ' every part of the contribution comes out 0.
                    Rows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If Rows.Length > 0 Then
                        Dim row As DataRow = Rows(0)

                        ' A null column is read as 0. ESSP and EGMP are Integers, so their columns
                        ' are rounded to whole multiples of the minimum wage.
                        IT = IIf(Not IsDBNull(row.Item("cpt")), row.Item("cpt"), 0)
                        GMP = IIf(Not IsDBNull(row.Item("pdt")), row.Item("pdt"), 0)
                        RPT = IIf(Not IsDBNull(row.Item("crpt")), row.Item("crpt"), 0)
                        OVT = IIf(Not IsDBNull(row.Item("ivt")), row.Item("ivt"), 0)
                        ESVT = IIf(Not IsDBNull(row.Item("cvt")), row.Item("cvt"), 0)
                        ESSP = IIf(Not IsDBNull(row.Item("cvst")), row.Item("cvst"), 0)
                        EGMP = IIf(Not IsDBNull(row.Item("ivst")), row.Item("ivst"), 0)
                    End If
                    '------- IT ------------------------------------------                 
                    Dim DiasTotales As Integer = DiasPer + oCOL("DPEND").Total + oCOL("DVAC").Total + oCOL("DPXP").Total
                    ' The days basis DiasTotales adds DVIG, DPEND, DVAC and DPXP. Absence days are
                    ' added on top of it only for the IT, GMP and RPT parts.
                    Dim DiasAus As Integer = oCOL("DAUS").Total
                    Dim DiasIncap As Integer = oCOL("DINCAP").Total

                    ' IT applies only to the part of the integrated wage above three minimum
                    ' wages. For example, an integrated wage of 500 against a minimum of 100, a
                    ' rate of 1.1 and 15 days give 200*0.011*15 = 33. A wage under the threshold
                    ' is clamped to 0.
                    IT = (SDI - SalarioMinimoDF * 3) * (IT / 100) * (DiasTotales + DiasAus)

                    If IT < 0 Then
                        IT = 0
                    End If


                    '------- GMP y RPT ----------------------------------------
                    GMP = SDI * ((GMP) / 100) * (DiasTotales + DiasAus)
                    ' GMP and RPT apply their rates to the full integrated wage over the days plus
                    ' absences.
                    RPT = SDI * ((RPT) / 100) * (DiasTotales + DiasAus)

                    '------------ OVT ------------------------------------------- 
                    If oTRAB.SueldoIntegrado >= EGMP * SalarioMinimoDF Then
                        ' The OVT base is capped at EGMP minimum wages. With EGMP 25 and a minimum
                        ' of 100, a wage of 3000 is charged as 2500.
                        OVT = SalarioMinimoDF * EGMP * (OVT / 100) * DiasTotales

                    Else
                        OVT = oTRAB.SueldoIntegrado * (OVT / 100) * DiasTotales


                    End If

                    '------ ESVT ----------------------------------------------
                    If oTRAB.SueldoIntegrado >= ESSP * SalarioMinimoDF Then
                        ' ESVT is capped the same way at ESSP minimum wages, and counts no absence
                        ' days.
                        ESVT = SalarioMinimoDF * ESSP * (ESVT / 100) * DiasTotales

                    Else
                        ESVT = oTRAB.SueldoIntegrado * (ESVT / 100) * DiasTotales
                    End If

                    If IT < 0 Then
                        IT = 0
                    End If

                    ' The five parts are summed into 52, and 52A is cleared.
                    oCOL("52").Total = IT + GMP + RPT + OVT + ESVT
                    oCOL("52A").Total = 0
                End If
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function
#End Region

#End Region

End Class
