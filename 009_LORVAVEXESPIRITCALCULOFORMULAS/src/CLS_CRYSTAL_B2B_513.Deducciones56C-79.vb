' Computes a worker's payroll deduction totals for concept codes 56C through 79. Each method
' writes the Total of one keyed entry in mCONCEPTOS. Most of them copy the manually captured
' amount (Cap1) when the concept is flagged Capturado and otherwise leave Total untouched. A few
' derive a default from the worker's category factor, company and branch keys, the shared
' gPARAMS02 parameters, the monthly or bimonthly accumulations in mANUALES, or totals of other
' concepts ("56", "40", "41", "DVIG", "DPEND", "DAUS", "DNOM"), so those must be computed before
' these methods run. Each method reports any exception in a message box instead of rethrowing, and
' none assigns a return value, so callers get Nothing back.
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_COLLECTION_CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.filtroPOS

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the total, with no Capturado check. For
    ''' example, Cap1=0, Cap2=150 and Cap3=90 gives 150. When all three are zero, Total is not reset
    ''' and keeps its previous value. Only mCONCEPTOS is read; the other parameters only match the
    ''' common calling signature.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With

            '-----------------------------------------------------------------------------------------------------------

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function

    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim Base As Double
                    Base = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' A captured amount always wins. The ElseIf below mixes And and Or without
                    ' parentheses, and VB's And binds tighter. The fixed CuotaSindicalMonto
                    ' therefore applies when (category S, a nonzero monto, and a company outside
                    ' 001-004, 006 and 012) or when company 005 has a branch other than 005,
                    ' whatever the category. Because And and Or do not short-circuit, every Trim
                    ' call runs, and all of them must be non-Nothing.
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    ElseIf (.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0) And .ClaveCompania.Trim <> "001" And .ClaveCompania.Trim <> "002" And .ClaveCompania.Trim <> "003" And .ClaveCompania.Trim <> "004" And .ClaveCompania.Trim <> "006" And .ClaveCompania.Trim <> "012" Or
                           .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005" Then
                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ' This branch is reached for category S workers who missed the fixed-amount
                    ' rule, such as those in the listed companies or any worker when
                    ' CuotaSindicalMonto is zero. Workers of other categories who match nothing
                    ' keep their previous Total.
                    ElseIf .CategoriaFactor.Trim = "S" Then

                        Dim dias As Double
                        ' Days counted are valid days plus pending days minus absences. For
                        ' example, DVIG 15, DPEND 0 and DAUS 1 give 14 days, and with SueldoDiario
                        ' 400 the total is 400 × 0.03 × 14 = 168.
                        dias = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total) - mCONCEPTOS.Item("DAUS").Total
                        mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * dias

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to category S workers in companies 009 or 012; anyone else keeps their previous
    ''' Total. A captured Cap1 overrides the computed charge. Otherwise 34.5 is charged per period,
    ''' and at month end the charge tops the monthly accumulation up to 69 instead.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                Else
                                    ' The monthly accumulation comes from mANUALES, not from the
                                    ' current concepts. For example, with 34.5 already accumulated
                                    ' at month end, 69 - 34.5 = 34.5 is charged; with nothing
                                    ' accumulated, the full 69 is charged. The Else covers both
                                    ' non-month-end periods and a month end where 69 has already
                                    ' been reached.
                                    If mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    Else
                                        mCONCEPTOS.Item("58A").Total = 34.5
                                    End If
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
    ''' Follows the same rule as d_58A_SEGURO_VIDA_CROC_ for companies 009/012 and category S, but
    ''' with a monthly target of 5 and a per-period charge of 2.5. For example, an accumulation of
    ''' 2.5 at month end yields 5 - 2.5 = 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                                     mPERIODO As CLS_PERIODO,
                                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                Else
                                    If mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                        mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                    Else
                                        mCONCEPTOS.Item("58B").Total = 2.5
                                    End If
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

    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                Dim BaseUMA As Double
                BaseUMA = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Total is cleared first, so a worker who is neither captured nor in category C
                ' ends with 0 rather than a stale value.
                .Item("59").Total = 0

                ' Among captured values, Cap1 is a direct amount. Cap2 is multiplied by
                ' gPARAMS02.Alimentos. For example, Cap1=0, Cap2=3 and Alimentos=25 give 75. When
                ' both are zero, the result is 0.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    'OBTENGO DE LOS CONCEPTOS DEL 40 AL 41
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function

    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                With mTRABAJADOR
                    ' The reset to zero means only the captured amount or the sindicato rule below
                    ' can leave a nonzero total.
                    mCONCEPTOS.Item("60A").Total = 0

                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    ' Only category S workers of company 005, branch 005 get the fixed
                    ' SeguroVidaSindicato amount. Branch 005 is exactly the branch that
                    ' d_58_CUOTA_SINDICAL_'s company-005 fixed-quota rule leaves out.
                    ElseIf .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                        mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    ' Computed on every call with no Capturado check: Cap1 scales the daily wage
                    ' and Cap2 is added as a flat amount. For example, SueldoDiario 350, Cap1 2
                    ' and Cap2 100 give 800. With both captures at zero, the total becomes 0.
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With

            '-----------------------------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' The deduction arises only from a captured amount. When not captured, Total keeps
                ' whatever it held before the call, unlike d_59 and d_60A, which clear it first.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''----------------------------------------
        Try
            'Base
            With mCONCEPTOS
                ' Same captured-only rule as d_63_PRES_CAJA_AHORRO_, applied to concept "65".
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function


    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            'Base
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured Cap1 wins. Otherwise category S workers in company 001 get a
                    ' fixed 5, except worker type "SMA". Those "SMA" workers fall under the "SM"
                    ' prefix rule of d_77_CUOTA_SINDICAL_MUSICOS_ instead. Anyone else keeps their
                    ' previous Total.
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    ElseIf (.CategoriaFactor.Trim = "S" And _
                        .ClaveCompania.Trim = "001" And _
                        .TipoTrabajador.Trim <> "SMA") Then
                        mCONCEPTOS.Item("65A").Total = 5
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function


    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "65B". Without a capture, Total is not
                ' touched.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "65C". Without a capture, Total is not
                ' touched.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "65F". Without a capture, Total is not
                ' touched.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try

    End Function

    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES

                        ' The housing insurance is charged only while concept 56 has a nonzero
                        ' total this period, so 56 must be calculated before this runs. Otherwise
                        ' 66 is forced to 0 even if a value was captured.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("66").Capturado Then
                                ' Takes the first nonzero of the three captures. The final Else is
                                ' reached only when all three are zero, so it stores 0.
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            ' Inside With mANUALES, .Item("66") reads the annual collection, so
                            ' this compares the bimonthly accumulation to the policy amount. Once
                            ' the policy is fully covered, the charge is 0.
                            ElseIf .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                ' At bimester end, the remainder is charged so the bimester sums
                                ' exactly to the policy. In other periods, the policy is split
                                ' evenly. For example, policy 30 and PeriodosBimestre 4 give 7.5
                                ' per period, and a bimester end with 22.5 accumulated charges 30
                                ' - 22.5 = 7.5.
                                If mPERIODO.IsBimestreFin Then
                                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                Else
                                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                End If
                            Else
                                mCONCEPTOS.Item("66").Total = 0
                            End If
                        Else
                            mCONCEPTOS.Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc,
               mPERIODO As CLS_PERIODO,
               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''----------------------------------------
        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "67". Without a capture, Total is not
                ' touched.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''----------------------------------------
        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "68". Without a capture, Total is not
                ' touched.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_68A_DESCUENTO_DENTISTA_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''----------------------------------------
        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "68A". Without a capture, Total is not
                ' touched.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_69_DESCUENTO_TIENDA_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''----------------------------------------
        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "69". Without a capture, Total is not
                ' touched.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_70_SEGURO_AUTOMOVIL_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "70". Without a capture, Total is not
                ' touched.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_71D_DESCUENTO_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "71D". Without a capture, Total is not
                ' touched.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "72". Without a capture, Total is not
                ' touched.
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_73_CUOTA_REPOSICION_EQ_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "73". Without a capture, Total is not
                ' touched.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " & ex.Message)
        End Try

    End Function

    Public Function d_74_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "74". Without a capture, Total is not
                ' touched.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_75_DESCUENTOS_COMEDOR_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "75". Without a capture, Total is not
                ' touched.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try

    End Function

    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc,
                     mPERIODO As CLS_PERIODO,
                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    ElseIf Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' For companies 001 and 002, the quota is 5% of the daily wage times
                            ' the DNOM total, which must already be computed. For example, 500 ×
                            ' 0.05 × 15 = 375.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        ' Company 004 pays a fixed 284 regardless of days. "SM" workers of any
                        ' other company keep their previous Total.
                        If .ClaveCompania.Trim = "004" Then
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "78". Without a capture, Total is not
                ' touched.
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "78A". Without a capture, Total is not
                ' touched.
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Base
            With mCONCEPTOS
                ' Captured-only copy of Cap1 for concept "79". Without a capture, Total is not
                ' touched.
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function

End Class
