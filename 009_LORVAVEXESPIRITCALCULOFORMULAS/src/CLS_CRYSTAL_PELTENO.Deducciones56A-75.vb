' Computes payroll deduction concepts 56A through 75 for one worker in one pay period. Each rule
' writes the Total of its own concept in the shared mCONCEPTOS collection and never assigns a
' return value. Most rules copy a manual capture (Capturado, Cap1 to Cap3). Others fall back to
' formulas keyed on the worker's company, branch, category and type, to flat amounts from the
' global gPARAMS02 parameters, or to monthly and bimonthly accumulations read from mANUALES.
' Several rules read Totals that other rules produce, such as DNOM, DVAC, DPEND, 40, 41 and 56, so
' those concepts must be calculated first; where no branch applies, many rules leave Total
' untouched and an earlier value survives.
Imports System.Windows.Forms
Imports MinetraLogic.v5._2._5._2
Imports Procnasa.v5._2._5._2.Conts
Imports MinetraLogic.v5._2._5._2.Procesos
Imports MinetraLogic.v5._2._5._2.Interfases
Imports MinetraCore.v5._2._5._2.Utils
Imports Procnasa.v5._2._5._2

Partial Public Class CLS_CRYSTAL_PELTENO : Implements I_FORMULARIO

    ''' <summary>
    ''' Reads only the 56A entry of mCONCEPTOS; the worker and period parameters are not read here.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc,
         mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Takes the first nonzero capture in order Cap1, Cap2, Cap3. If all are zero,
                ' Total keeps its prior value.
                If .Item("56A").Cap1 <> 0 Then
                    ' The test is only for nonzero, so a negative Cap1 also wins and becomes a
                    ' negative Total.
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            ' Errors are shown to the user and swallowed, so the payroll run continues with Total
            ' as it stood when the exception occurred.
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only mCONCEPTOS is read; the annual, balance and overtime collections are accepted but not
    ''' used by this rule.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(
        mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS,
        mSALDOS As CLS_SALDOS_COLLECTION,
        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Same first-nonzero order as 56A. All zero leaves Total as it was.
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Union dues are chosen in priority order: a captured Cap1, then the flat
    ''' gPARAMS02.CuotaSindicalMonto, then a per-company formula for category S. A worker who
    ''' matches none of these, for example a non-S worker in company 001, keeps the prior Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' IIf evaluates both parameter values before choosing, so both must be readable
                ' even though only one is used.
                Dim mUMAVALOR As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' A capture copies Cap1 alone; Cap2 and Cap3 are ignored for this concept, and a
                ' captured zero still overwrites Total.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 _
                            And (mTRABAJADOR.ClaveCompania.Trim <> "001" And
                                mTRABAJADOR.ClaveCompania.Trim <> "002" And
                                mTRABAJADOR.ClaveCompania.Trim <> "003" And
                                mTRABAJADOR.ClaveCompania.Trim <> "004" And
                                mTRABAJADOR.ClaveCompania.Trim <> "005" And
                                mTRABAJADOR.ClaveCompania.Trim <> "006" And
                                mTRABAJADOR.ClaveCompania.Trim <> "012") Or
                            (mTRABAJADOR.ClaveCompania.Trim = "005" And
                             mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                    ' Or binds looser than And, so this branch is taken when either group holds.
                    ' The first group is category S with a nonzero flat amount in a company
                    ' outside 001 to 006 and 012. The second is any worker of company 005 outside
                    ' branch 005, whatever the category or the parameter. Because And does not
                    ' short-circuit, every Trim in the condition runs.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Workers whose type starts with "SM" get no amount here, and Total keeps
                    ' whatever it held before.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        ' Three percent of daily salary per paid day, for example 300 * 0.03 * 15
                        ' = 135. DNOM must already hold this period's day count.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                    End If
                    ' Company 002 uses two percent, for example 300 * 0.02 * 15 = 90, and also
                    ' skips types beginning with "SM".
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        ' Company 003 also counts vacation and DPEND days, for example 300 * 0.03
                        ' * (12 + 2 + 1) = 135.
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    End If
                    ' The company tests below are independent Ifs, not ElseIf. Company 004 can
                    ' pass both the month-start and the month-end test in one period, and then the
                    ' later assignment stands.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And
                        mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And
                        mPERIODO.IsMesInicio Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' At month end company 004 charges again only if nothing was accumulated this
                    ' month. Otherwise Total is left unchanged.
                    If mTRABAJADOR.ClaveCompania.Trim = "004" And
                        mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And
                        mANUALES("58").AcumuladoMensual = 0 And
                        mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' Company 005 branch 005 fails both groups of the flat condition above, so it
                    ' is handled here and charged only in the month's closing period. Other
                    ' periods leave Total untouched.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And
                        mTRABAJADOR.ClaveSucursal.Trim = "005" And
                        mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' Company 006 uses the same two percent as 002 but has no exclusion for "SM"
                    ' types.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                        ' Half of one daily UMA when AplicaUma is "SI", and half of the daily
                        ' minimum wage otherwise.
                        .Item("58").Total = mUMAVALOR / 2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Spreads a monthly 69 over the month. The closing period takes whatever of 69 the month has
    ''' not yet accumulated, so the month never exceeds 69 through this rule.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Inside this inner With a leading dot means the worker, which is why every
                ' concept lookup below names mCONCEPTOS explicitly.
                With mTRABAJADOR
                    ' Only category S in companies 009 and 012 are handled. For anyone else Total
                    ' is left untouched, captured values included.
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then
                        If mCONCEPTOS("58A").Capturado Then
                            mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1
                        ElseIf mPERIODO.IsMesFin Then
                            ' For example, with 34.5 already accumulated this month the closing
                            ' charge is 34.5, and with 80 accumulated Math.Max turns -11 into 0.
                            mCONCEPTOS("58A").Total = Math.Max(0, 69 - mANUALES("58A").AcumuladoMensual)
                        Else
                            ' Every other period charges half of the monthly 69.
                            mCONCEPTOS("58A").Total = 34.5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same scheme as 58A with a monthly 5: 2.5 in each ordinary period, and at month end 5 minus
    ''' the month's accumulation, floored at 0. For example, 2.5 accumulated leaves 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then
                        If mCONCEPTOS("58B").Capturado Then
                            mCONCEPTOS("58B").Total = mCONCEPTOS("58B").Cap1
                        ElseIf mPERIODO.IsMesFin Then
                            ' The month-end charge is computed from mANUALES("58B"), so the annual
                            ' collection must hold this concept's monthly accumulation.
                            mCONCEPTOS("58B").Total = Math.Max(0, 5 - mANUALES("58B").AcumuladoMensual)
                        Else
                            mCONCEPTOS("58B").Total = 2.5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cafeteria deduction: a capture decides the amount first, and only uncaptured category C
    ''' workers fall through to the sum of concepts 40 and 41.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mUMAVALOR As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Reset first so a non-captured worker outside category C ends at zero instead of
                ' keeping an earlier value.
                .Item("59").Total = 0
                ' A captured worker never reaches the category C rule, even when all captures are
                ' zero; that case yields 0.
                If .Item("59").Capturado Then
                    ' Cap1 is read as a direct amount and wins over Cap2 whenever it is nonzero;
                    ' Cap3 is never read.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        ' Cap2 is a count multiplied by the gPARAMS02.Alimentos price, for example
                        ' 10 * 25 = 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else : .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    ' For category C the cafeteria deduction mirrors concepts 40 and 41, which
                    ' must already be calculated.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life insurance: a captured Cap1, or otherwise the parameter amount for category S workers of
    ''' company 005 branch 005.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Reset so that only captured workers or category S in company 005 branch 005
                    ' carry an amount.
                    mCONCEPTOS("60A").Total = 0
                    If mCONCEPTOS("60A").Capturado Then
                        mCONCEPTOS("60A").Total = mCONCEPTOS("60A").Cap1
                    ' AndAlso skips the company and branch test for workers outside category S,
                    ' while the inner And evaluates both of its sides.
                    ElseIf .CategoriaFactor.Trim = "S" AndAlso (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005") Then
                        ' The full gPARAMS02.SeguroVidaSindicato amount is charged every period,
                        ' with no monthly spreading or accumulation check.
                        mCONCEPTOS("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Salary advance is recomputed from the captures on every call, so any earlier Total for 61 is
    ''' always replaced.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Not gated by Capturado: Cap1 counts days of salary and Cap2 adds a flat
                    ' amount, for example 300 * 2 + 100 = 700. With both captures zero the Total
                    ' is zero.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured amount is copied. Without a capture, Total keeps its prior
                ' value. The rules below follow the same pattern.
                If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The balance collection mSALDOS is accepted but not read; the result depends only on the
    ''' capture and the worker's keys.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A capture wins even for the category rule, and a worker with neither a
                    ' capture nor the category S, company 001 match keeps the prior Total.
                    If mCONCEPTOS("65A").Capturado Then
                        mCONCEPTOS("65A").Total = mCONCEPTOS("65A").Cap1
                    ' A flat 5 only for category S in company 001, excluding type SMA.
                    ElseIf .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                        mCONCEPTOS("65A").Total = 5
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " + ex.Message)
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " + ex.Message)
        End Try
    End Function
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Written on a single line, the If copies Cap1 only when Capturado is set, exactly like the
    ''' block form used by 65B and 65C.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Housing insurance is charged only for workers with an active INFONAVIT deduction. It either
    ''' takes a capture, or spreads gPARAMS02.PolizaSeguroInfonavit over the periods of a two-month
    ''' span so that the span adds up to the policy.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(
        mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The outer With is the period and the inner is the concept collection, so a leading
            ' dot below means mCONCEPTOS; period members are named as mPERIODO.
            With mPERIODO
                With mCONCEPTOS
                    ' The housing insurance applies only when concept 56 already has a nonzero
                    ' Total, so 56 must be calculated before this rule.
                    If .Item("56").Total <> 0 Then    '56 INFONAVIT
                        ' A capture takes precedence over the bimonthly spreading even when its
                        ' values are all zero.
                        If .Item("66").Capturado Then
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' All three captures are zero here, so this yields zero.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        ElseIf mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            ' Reached only while the bimonthly accumulation is still below the
                            ' policy; once it reaches the policy, Total is 0. For example, a 300
                            ' policy over 4 periods charges 75 per ordinary period, and with 225
                            ' accumulated the closing period charges the remaining 75.
                            If mPERIODO.IsBimestreFin Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                            Else : .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                            End If
                        Else : .Item("66").Total = 0
                        End If
                    Else : .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concepts 67 through 75 follow the capture-only pattern, so none of them reads the worker,
    ''' the period or any other concept.
    ''' </summary>
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc,
        mPERIODO As CLS_PERIODO,
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then .Item("67").Total = .Item("67").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " + ex.Message)
        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc,
     mPERIODO As CLS_PERIODO,
     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " + ex.Message)
        End Try
    End Function
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then .Item("68A").Total = .Item("68A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " + ex.Message)
        End Try
    End Function
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " + ex.Message)
        End Try
    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc,
    mPERIODO As CLS_PERIODO,
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then .Item("70").Total = .Item("70").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " + ex.Message)
        End Try
    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then .Item("71D").Total = .Item("71D").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " + ex.Message)
        End Try
    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then .Item("72").Total = .Item("72").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " + ex.Message)
        End Try
    End Function
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " + ex.Message)
        End Try
    End Function
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then .Item("74").Total = .Item("74").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " + ex.Message)
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc,
mPERIODO As CLS_PERIODO,
mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike concept 59, this cafeteria concept never reads concepts 40 and 41 or
                ' gPARAMS02.Alimentos; only a captured Cap1 sets it.
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " + ex.Message)
        End Try
    End Function

End Class
