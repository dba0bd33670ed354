' Deduction formulas for the payroll calculation: each method sets the Total of one deduction
' concept in mCONCEPTOS, looked up by its concept code. Most methods copy a captured amount when
' the concept's Capturado flag is set. The union dues, life insurance, meals, funeral and housing
' insurance rules instead derive the amount from the worker's company, branch, category and type,
' the period flags, monthly or two-month accumulations in mANUALES, and global parameters in
' gPARAMS02. Some deductions read other concepts' totals (DNOM, DVAC, DPEND, 40, 41 and 56), so
' those must be calculated earlier in the same run. The methods are Functions but assign no return
' value; their only effect is the Totals they write.
Imports System.Windows.Forms
Imports LORVAVEX.Formulas
Imports LORVAVEX.Formulas.ConstantesNomF
Imports LORVAVEXConstants = LORVAVEX.Formulas.ConstantesNomF
Imports System.Math
Imports LORVAVEX.Formulas.Utils02
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.RECIBO_ELECTRONICO

Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Zero typed as Double, so the Cap and accumulation fields are compared against a Double
    ''' rather than an Integer literal.
    ''' </summary>
    Private Const vNumCERO As Double = 0


#Region "DEDUCCIONES"

#Region "LETRA C"
    ''' <summary>
    ''' Reads only mCONCEPTOS. The worker, period, annual, balance and overtime arguments are
    ''' accepted but not used, and the Capturado flag is not checked, so any nonzero capture field
    ''' takes effect.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             mANUALES As CLS_COLLECTION_CONCEPTOS,
                             mSALDOS As CLS_SALDOS_COLLECTION,
                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                            )
        ' On any exception the error is shown in a message box and the concept keeps the Total it
        ' had before, so the payroll run continues.
        Try
            With mCONCEPTOS
                ' The first nonzero capture field wins. When all three are zero, Total is left as
                ' it was.
                If .Item("56C").Cap1 <> vNumCERO Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> vNumCERO Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> vNumCERO Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

#End Region

#Region "LETRA S"
    ''' <summary>
    ''' Union dues (concept 58). The worker's category, company, branch and type choose one of three
    ''' sources: the captured amount, the flat global amount CuotaSindicalMonto, or a
    ''' company-specific percentage of daily salary times paid days. When no rule matches, the Total
    ''' already held is kept, because nothing resets it first.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             mANUALES As CLS_COLLECTION_CONCEPTOS
                            )

        Try
            ' Daily UMA when the concept is flagged "SI", otherwise the Mexico City minimum wage.
            ' Only company 012 uses it below.
            Dim UMA As Double = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS
                With mPERIODO
                    ' Inside this innermost With, a bare dot refers to the worker. That is why
                    ' every concept lookup below is written out in full as mCONCEPTOS.Item.
                    With mTRABAJADOR
                        ' A captured amount overrides every company rule below.
                        If mCONCEPTOS.Item("58").Capturado Then
                            ' Cap1 is taken even when it is zero, so a captured zero suppresses
                            ' the dues for this period.
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        ' And binds tighter than Or here, so this reads (S and nonzero flat amount
                        ' and company outside the list) Or (company 005 outside branch 005). The
                        ' second group alone is enough: company 005 outside branch 005 takes the
                        ' flat amount whatever its category.
                        ElseIf .CategoriaFactor.Trim = "S" And
                               gPARAMS02.CuotaSindicalMonto <> 0 And
                               (.ClaveCompania.Trim <> "001" And
                                .ClaveCompania.Trim <> "002" And
                                .ClaveCompania.Trim <> "003" And
                                .ClaveCompania.Trim <> "004" And
                                .ClaveCompania.Trim <> "005" And
                                .ClaveCompania.Trim <> "006" And
                                .ClaveCompania.Trim <> "012") Or
                               (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005") Then
                            ' Example: a category S worker in company 007 with a flat amount of 50
                            ' is charged 50. A worker in company 005, branch 003, of any category,
                            ' also lands here, even when the flat amount is zero, because the
                            ' second group does not test the amount.
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        Else
                            ' These company checks are separate Ifs, not ElseIf. If several
                            ' matched, the last assignment would win, and a worker matching none
                            ' keeps the Total already held.
                            If .CategoriaFactor.Trim = "S" Then

                                ' Mid(...,1,2) skips every worker type starting with "SM".
                                ' Example: daily salary 400 and 15 paid days give 400 * 0.03 * 15
                                ' = 180.
                                If .ClaveCompania.Trim = "001" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * (3 / 100)) * mCONCEPTOS.Item("DNOM").Total
                                End If

                                ' Company 002 uses 2 percent with the same "SM" exclusion.
                                ' Example: 400 * 0.02 * 15 = 120.
                                If .ClaveCompania.Trim = "002" And Mid(.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * (2 / 100)) * mCONCEPTOS.Item("DNOM").Total
                                End If

                                If .ClaveCompania.Trim = "003" Then
                                    ' Company 003 also counts vacation days (DVAC) and pending
                                    ' days (DPEND) in the base, not just paid days (DNOM).
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * (3 / 100)) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                                End If

                                ' Company 004 charges the flat amount in the first period of the
                                ' month.
                                If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                    ' Unlike companies 001 and 002, this test excludes only the
                                    ' exact type "SMA", so other types starting with "SM" are
                                    ' still charged.
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If

                                ' At month end the flat amount is charged only when nothing has
                                ' been accumulated for 58 this month, so a month whose first
                                ' period missed it still gets one charge.
                                If .ClaveCompania.Trim = "004" And .TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = vNumCERO And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If

                                ' Only category S workers in company 005, branch 005, reach this
                                ' point, and they are charged only in the month-end period. Other
                                ' company 005 branches take the flat amount in the ElseIf above.
                                If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If

                                ' Company 006 applies 2 percent of the daily salary per paid day
                                ' with no worker-type exclusion. Example: 300 * 0.02 * 14 = 84.
                                If .ClaveCompania.Trim = "006" Then
                                    mCONCEPTOS.Item("58").Total = (.SueldoDiario * (2 / 100)) * mCONCEPTOS.Item("DNOM").Total
                                End If

                                If .ClaveCompania.Trim = "012" Then
                                    ' Example: a daily value of 108.57 gives a due of 54.285 per
                                    ' period.
                                    mCONCEPTOS.Item("58").Total = UMA / 2
                                End If

                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Any failure, such as a concept code missing from the collection, is reported here
            ' and leaves 58's Total as it was.
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union life insurance (concept 58A) for category S workers in companies 009 and 012. Each
    ''' period charges 34.5, half of a monthly 69. At month end the charge tops the month up to 69.
    ''' Example: with 34.5 already accumulated, the month-end period charges 34.5; with 0
    ''' accumulated, it charges 69.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             mANUALES As CLS_COLLECTION_CONCEPTOS
                            )

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ' AndAlso means the category is tested only after the company test
                            ' passes. Workers outside these companies keep whatever Total 58A
                            ' already held.
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso
                               .CategoriaFactor.Trim = "S" Then
                                ' A captured amount wins over the monthly top-up.
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                    mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                Else
                                    mCONCEPTOS.Item("58A").Total = 34.5
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same scheme as 58A for concept 58B, with a monthly target of 5 and 2.5 per period. Example:
    ''' with 2.5 accumulated at month end the charge is 2.5; with nothing accumulated it is the full
    ''' 5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             mANUALES As CLS_COLLECTION_CONCEPTOS
                            )

        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso
                               .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                Else
                                    mCONCEPTOS.Item("58B").Total = 2.5
                                End If
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Employee meals (concept 59). A capture takes priority, either as a direct amount or as a
    ''' meal count. Otherwise category C workers are charged the sum of concepts 40 and 41.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                         mPERIODO As CLS_PERIODO,
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                        )
        Try
            Dim UMA As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS
                ' Reset first, so a worker who is neither captured nor category C ends at zero
                ' instead of keeping an earlier Total.
                .Item("59").Total = vNumCERO

                ' Cap1 is preferred over Cap2. Example: Cap1 = 0 and Cap2 = 4 with a meal price of
                ' 25 gives 100. When both are zero, the result is zero.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> vNumCERO Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> vNumCERO Then
                        ' Cap2 is a count multiplied by the meal price parameter. Example: 10 with
                        ' a price of 25 gives 250.
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' For category C the total mirrors concepts 40 and 41, so those must already
                    ' hold this period's totals when this runs.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union life insurance (concept 60A). The amount is a captured Cap1 or the global
    ''' SeguroVidaSindicato parameter; no period or accumulation is consulted.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                        )
        Try
            With mCONCEPTOS
                ' Reset first, so only captured workers and category S in company 005 branch 005
                ' carry an amount.
                .Item("60A").Total = vNumCERO
                With mTRABAJADOR
                    If mCONCEPTOS.Item("60A").Capturado Then
                        ' Cap1 is used as captured, so a captured zero leaves the deduction at
                        ' zero.
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1

                    ' AndAlso stops the company and branch test when the category is not S. Both
                    ' company and branch must equal "005".
                    ElseIf .CategoriaFactor.Trim = "S" AndAlso
                       (.ClaveCompania.Trim = "005" And
                       .ClaveSucursal.Trim = "005") Then

                        mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "LETRA A"

    ''' <summary>
    ''' Salary advance (concept 61). The period argument is not read. Because the Total is always
    ''' overwritten, an earlier value never carries over.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Computed every time, with no Capturado check. Cap1 is days advanced at the
                    ' daily salary and Cap2 a fixed amount. Example: 400 * 3 + 500 = 1700. Both
                    ' empty gives zero.
                    mCONCEPTOS.Item("61").Total = .SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings-fund loan (concept 63). The amount comes only from capture; the worker and period
    ''' arguments are not read.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                            mPERIODO As CLS_PERIODO,
                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                           )
        Try
            With mCONCEPTOS
                ' Like the other captured-only deductions below, Total is written only when
                ' captured; otherwise it keeps whatever value it already held.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other deductions (concept 65). Cap1 is used as entered, so the result is only as large as
    ''' the captured figure.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                         mPERIODO As CLS_PERIODO,
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                        )
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Funeral expenses (concept 65A). A captured Cap1 wins; otherwise a fixed per-period amount
    ''' applies to one company. The balances argument mSALDOS is not read. Workers outside the rule
    ''' keep any earlier Total, because no reset is done.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc,
                         mPERIODO As CLS_PERIODO,
                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         mSALDOS As CLS_SALDOS_COLLECTION
                        )
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    Else
                        ' Fixed 5 per period for category S in company 001, except worker type
                        ' SMA.
                        If .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                            mCONCEPTOS.Item("65A").Total = 5
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Petty-cash advance (concept 65B). Captured only; Cap2 and Cap3 are ignored here.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                               )
        Try
            With mCONCEPTOS
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Phone-call discount (concept 65C). Only Cap1 is copied, and only when Capturado is set.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                           )
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Card replacement (concept 65F). Captured only, with the same copy of Cap1.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Housing insurance (concept 66), tied to concept 56. Unlike most methods here, every path
    ''' that is not captured sets the Total explicitly, so a stale value cannot survive. The
    ''' captured branch takes any of the three capture fields. The automatic branch spreads the
    ''' global PolizaSeguroInfonavit amount over the two-month period, using mANUALES' two-month
    ''' accumulation.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS
                                          )
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' The housing insurance applies only while concept 56 has a nonzero total, so
                    ' 56 must be computed before this.
                    If .Item("56").Total <> vNumCERO Then
                        If .Item("66").Capturado Then
                            ' The first nonzero capture field is used. When all three are zero,
                            ' the Cap1 fallback yields zero.
                            If .Item("66").Cap1 <> vNumCERO Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> vNumCERO Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> vNumCERO Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Once the two-month accumulation reaches the policy amount, nothing
                            ' more is charged in that period pair.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                ' The policy is spread evenly across the periods of the two
                                ' months, and the last period takes whatever remains. Example:
                                ' policy 30 over 4 periods charges 7.5 each; with 22.5 accumulated
                                ' the last period charges 7.5, with 15 it charges 15.
                                If mPERIODO.IsBimestreFin Then
                                    ' The last period charges the exact remainder, so the
                                    ' two-month sum equals the policy amount even when the even
                                    ' split left a different amount accumulated.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - _
                                                mANUALES.Item("66").AcumuladoBimestral
                                Else
                                    ' PeriodosBimestre is the divisor. Since both operands are
                                    ' Doubles, a zero count would give an infinite Double rather
                                    ' than raising an exception.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                .Item("66").Total = vNumCERO
                            End If
                        End If
                    Else
                        .Item("66").Total = vNumCERO
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Housing deduction (concept 67). Captured only; not linked to concept 56 or 66.
    ''' </summary>
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                        )
        Try
            With mCONCEPTOS
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Responsibilities deduction (concept 68). Only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                            )
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dentist discount (concept 68A). Only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                              )
        Try
            With mCONCEPTOS
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Store discount (concept 69). Only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           )
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Car insurance (concept 70). Only a captured Cap1 sets it; nothing in the period is
    ''' considered.
    ''' </summary>
    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                           )
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Footwear discount (concept 71D). Only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                             )
        Try
            With mCONCEPTOS
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Officials and employees deduction (concept 72). Only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                                 )
        Try
            With mCONCEPTOS
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Equipment replacement fee (concept 73). Only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                              )
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uniform deduction (concept 74). Only a captured Cap1 sets it.
    ''' </summary>
    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                   )
        Try
            With mCONCEPTOS
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dining-room discount (concept 75). It is set only by capture, separately from concept 59,
    ''' whose Total is computed from concepts 40 and 41 or from its own capture.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                   )
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            ' As in every method here, a lookup or conversion error is shown in a message box
            ' instead of being raised, and the Total keeps the value it held before the call.
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

#End Region


#End Region


End Class
