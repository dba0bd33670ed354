' Computes payroll deductions 56C through 75 for one worker and one period by writing the Total of
' each concept in the shared mCONCEPTOS collection, keyed by concept code. Most methods copy a
' captured amount (Cap1) into Total; a few derive it from the worker's company, branch, category
' and worker type, from gPARAMS02 settings, from period flags such as IsMesFin or IsBimestreFin,
' and from amounts accumulated so far in mANUALES. Some results read totals of other concepts
' ("DNOM", "40", "41", "56"), so those must already be computed when these methods run. Each
' method catches its own exceptions, shows a message box naming itself and returns normally, so
' the run goes on with whatever Total the concept held.
Imports Core_Nomina.MODELO_DEDUCCION_INFONAVIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_SFO_028 : Implements I_FORMULARIO
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Cap1, Cap2 and Cap3 are tested as Booleans, so a value counts only when it is
            ' nonzero. The first nonzero one becomes Total; for example Cap1 = 0 and Cap2 = 150
            ' gives 150. When all three are zero, Total is not touched.
            With mCONCEPTOS
                If .Item("56C").Cap1 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " + ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' And binds tighter than Or, so this branch fires for (category "S", a nonzero
    ''' CuotaSindicalMonto and a company outside 001, 002, 003, 004, 005, 006 and 012) or for any company
    ''' 005 worker whose branch is not "005". The second case ignores the category and the amount. A
    ''' captured value always wins over both.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UMA As Double
                ' Daily reference value used only by the company 012 branch below: the daily UMA
                ' when the concept's AplicaUma is "SI", otherwise the Mexico City minimum wage.
                UMA = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' A captured concept takes Cap1 as is and skips every rule below.
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf (mTRABAJADOR.CategoriaFactor.Trim() = "S") And gPARAMS02.CuotaSindicalMonto <> 0 And
                        (mTRABAJADOR.ClaveCompania.Trim() <> "001" And mTRABAJADOR.ClaveCompania.Trim() <> "002" And mTRABAJADOR.ClaveCompania.Trim() <> "003" And mTRABAJADOR.ClaveCompania.Trim() <> "004" And mTRABAJADOR.ClaveCompania.Trim() <> "005" And mTRABAJADOR.ClaveCompania.Trim() <> "006" And mTRABAJADOR.ClaveCompania.Trim() <> "012") Or
                            mTRABAJADOR.ClaveCompania.Trim() = "005" And
                                mTRABAJADOR.ClaveSucursal.Trim() <> "005" Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "S" Then
                    ' Mid(...,1,2) tests the first two characters, so any worker type starting
                    ' with "SM" (for example "SMA") is excluded. The rate is 3% of daily salary
                    ' per day paid. Worked example: SueldoDiario 300 and DNOM 15 give 300 * 0.03 *
                    ' 15 = 135.
                    If mTRABAJADOR.ClaveCompania.Trim() = "001" And
                            Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * .Item("DNOM").Total
                    End If
                    ' Same as company 001 but at 2%: SueldoDiario 300 and DNOM 15 give 90.
                    If mTRABAJADOR.ClaveCompania.Trim() = "002" And
                           Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 2) <> "SM" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If
                    ' Company 003 applies 3% with no worker-type filter, and its day count adds
                    ' vacation days (DVAC) and the days read from DPEND to the paid days. Example:
                    ' 300 * 0.03 * (15 + 2 + 1) = 162.
                    If mTRABAJADOR.ClaveCompania.Trim() = "003" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
                    End If
                    ' Unlike 001 and 002, company 004 compares the whole trimmed type to "SMA", so
                    ' a type such as "SMB" is still charged. Here the flat amount is charged in
                    ' the first period of the month.
                    If mTRABAJADOR.ClaveCompania.Trim() = "004" And
                            mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And
                               mPERIODO.IsMesInicio Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' In the last period of the month, the flat amount is charged again only if
                    ' nothing was accumulated for "58" this month. A period that is both start and
                    ' end of a month satisfies both Ifs and gets the same amount once.
                    If mTRABAJADOR.ClaveCompania.Trim() = "004" And
                            mTRABAJADOR.TipoTrabajador.Trim() <> "SMA" And
                            mANUALES.Item("58").AcumuladoMensual = 0 And
                            mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ' Company 005 with branch 005 pays the flat amount only in the month's closing
                    ' period.
                    If mTRABAJADOR.ClaveCompania.Trim() = "005" And
                             mTRABAJADOR.ClaveSucursal.Trim() = "005" And
                             mPERIODO.IsMesFin Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim() = "006" Then
                        .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
                    End If
                    ' Company 012 pays half the daily reference value chosen above, whatever the
                    ' salary or the days paid.
                    If mTRABAJADOR.ClaveCompania.Trim() = "012" Then
                        .Item("58").Total = UMA / 2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCptoAnual As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPerNom As CLS_PERIODO = mPERIODO
                Dim mTraba As CLS_TRABAJADORc = mTRABAJADOR
                ' Applies only to category "S" workers of companies 009 or 012. For anyone else
                ' Total is left unchanged. The m-prefixed locals are plain aliases of the
                ' parameters.
                If (mTraba.ClaveCompania.Trim() = "009" Or
                   mTraba.ClaveCompania.Trim() = "012") AndAlso
                       mTraba.CategoriaFactor.Trim() = "S" Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        ' Monthly cap of 69. In the month's last period, if less than 69 has
                        ' accumulated, the missing part is charged: with 34.5 already accumulated
                        ' the charge is 34.5, and with 20 accumulated it is 49. In every other
                        ' case, including a last period where 69 or more has already accumulated,
                        ' the charge is half of 69, or 34.5.
                        If (mPerNom.IsMesFin = True) And
                            (mCptoAnual.Item("58A").AcumuladoMensual < 69) Then
                            .Item("58A").Total = 69 - mCptoAnual.Item("58A").AcumuladoMensual
                        Else
                            .Item("58A").Total = (69 / 2)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCptoAnual As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPerNom As CLS_PERIODO = mPERIODO
                Dim mTraba As CLS_TRABAJADORc = mTRABAJADOR
                ' Same eligibility and structure as 58A, with a monthly amount of 5.
                If (mTraba.ClaveCompania.Trim() = "009" Or
                   mTraba.ClaveCompania.Trim() = "012") AndAlso
                       mTraba.CategoriaFactor.Trim() = "S" Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        ' In the month's last period, the charge is 5 minus the amount
                        ' accumulated, if that is below 5. For example, 2.5 accumulated gives 2.5
                        ' and 1 accumulated gives 4. Otherwise the charge is 2.5.
                        If (mPerNom.IsMesFin = True) And
                            (mCptoAnual.Item("58B").AcumuladoMensual < 5) Then
                            .Item("58B").Total = 5 - mCptoAnual.Item("58B").AcumuladoMensual
                        Else
                            .Item("58B").Total = (5 / 2)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UMA As Double
                UMA = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Total is reset to 0 first, so a worker who matches none of the branches ends
                ' with 0 rather than a leftover amount.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' A captured amount in Cap1 wins. Otherwise Cap2 is read as a count and
                    ' multiplied by gPARAMS02.Alimentos, so 4 with Alimentos 25 gives 100. When
                    ' both are zero the result is 0.
                    If .Item("59").Cap1 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                ' Reset to 0 so that ineligible workers end with no charge.
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf (T.CategoriaFactor.Trim() = "S") AndAlso
                        (T.ClaveCompania.Trim() = "005" And T.ClaveSucursal.Trim() = "005") Then
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " + ex.Message)
        Finally
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Always recomputed, whether or not the concept was captured: Cap1 days of daily
                ' salary plus the fixed amount in Cap2. For example, SueldoDiario 250, Cap1 = 2
                ' and Cap2 = 100 give 600. With both caps at zero the result is 0.
                .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured concept gets a Total, copied from Cap1. Otherwise Total is left
                ' as it was.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same pattern: a captured Cap1 becomes Total, and otherwise Total is unchanged.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim T As CLS_TRABAJADORc = mTRABAJADOR
                ' A captured Cap1 wins. Otherwise category "S" workers of company 001 pay a fixed
                ' 5 per period, unless their trimmed worker type is exactly "SMA". The mSALDOS
                ' argument is not read.
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                ElseIf T.CategoriaFactor.Trim() = "S" And T.ClaveCompania.Trim() = "001" And
                        T.TipoTrabajador.Trim() <> "SMA" Then
                    .Item("65A").Total = 5
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies the captured Cap1 into Total, and leaves Total unchanged when nothing was
                ' captured.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule: Total comes from Cap1, or stays unchanged.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule, with no automatic amount.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim cptoAnual As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim perNomina As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' This concept is charged only when concept "56" has a nonzero Total for the
                ' period, so "56" must be computed first. Otherwise Total is forced to 0.
                If .Item("56").Total Then
                    ' Among the captured values, the first nonzero Cap takes precedence. When all
                    ' three are zero, the final Else copies Cap1, which is zero then, so Total
                    ' becomes 0.
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' The bimonthly premium PolizaSeguroInfonavit is spread evenly over the
                        ' periods of the bimester. In the bimester's last period, the remainder is
                        ' charged so the total reaches the premium. For example, a premium of 30
                        ' with 4 periods gives 7.5 per period, and with 22.5 accumulated the last
                        ' period charges 7.5. Once the accumulated amount reaches the premium, the
                        ' charge is 0.
                        If cptoAnual.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If perNomina.IsBimestreFin Then ''Si ya es el último periodo del Bimestre
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - cptoAnual.Item("66").AcumuladoBimestral ''Para completar la Cantidad
                            Else
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / perNomina.PeriodosBimestre
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies the captured Cap1, and otherwise leaves Total as it was.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule: Cap1 when captured, otherwise Total is unchanged.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule, with no computed amount.
                If .Item("68A").Capturado Then
                    .Item("68A").Total = .Item("68A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68A_DESCUENTO_DENTISTA_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule; an uncaptured concept keeps its Total.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_DESCUENTO_TIENDA_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule: Total is Cap1 only when Capturado is set.
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_SEGURO_AUTOMOVIL_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule, with no computed amount.
                If .Item("71D").Capturado Then
                    .Item("71D").Total = .Item("71D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_DESCUENTO_CALZADO_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule; an uncaptured concept keeps its Total.
                If .Item("72").Capturado Then
                    .Item("72").Total = .Item("72").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_FUNCIONARIOS_EMPLEADOS_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule: Cap1 when captured.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CUOTA_REPOSICION_EQ_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule, with no automatic amount.
                If .Item("74").Capturado Then
                    .Item("74").Total = .Item("74").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_UNIFORMES_ : " + ex.Message)
        Finally
        End Try
    End Function
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-only rule. It is kept separate from concept "59", which does
                ' compute amounts for uncaptured workers.
                If .Item("75").Capturado Then
                    .Item("75").Total = .Item("75").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " + ex.Message)
        Finally
        End Try
    End Function
End Class
