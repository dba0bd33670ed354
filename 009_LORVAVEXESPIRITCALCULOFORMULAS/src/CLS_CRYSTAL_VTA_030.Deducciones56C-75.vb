' Computes payroll deduction totals for concept codes 56C through 75 for one worker and one
' period, each method writing the Total of its own item in the mCONCEPTOS collection. Most methods
' copy the captured amount Cap1 into Total when Capturado is set. Others derive the amount from
' the worker's company key, branch, category and worker type, from period flags, from global
' parameters in gPARAMS02 and from accumulations in mANUALES. Several read Totals of other
' concepts (DNOM, DVAC, DPEND, 40, 41, 56), so those must be computed before these methods run.
' Any exception is shown in a message box, and the affected Total keeps whatever value it already
' had.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports LORVAVEX.ESPIRIT

Imports System.Runtime.InteropServices

Partial Public Class CLS_CRYSTAL_VTA_030
  Implements I_FORMULARIO

''' <summary>
''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado; for example Cap1 = 0,
''' Cap2 = 150 and Cap3 = 200 give 150. When all three are zero, Total is left unchanged rather than
''' reset.
''' </summary>
Public Function d_56C_ComplementoInfonavit( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
Catch ex As Exception
    MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
End Try
End Function

''' <summary>
''' Union dues. A captured amount wins, then a fixed amount, then per-company formulas for category
''' "S" workers. A company whose rules do not match leaves Total at its previous value, because
''' Total is never reset here.
''' </summary>
Public Function d_58_CUOTA_SINDICAL_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

Try
    With mCONCEPTOS
        ' Chooses the daily UMA when the concept's AplicaUma flag is "SI", otherwise the minimum
        ' wage; of the branches below, only the company "012" one reads it.
        Dim nUMA As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


        If .Item("58").Capturado = True Then
            .Item("58").Total = .Item("58").Cap1
        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And _
            (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "005" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or _
            (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then

            ' And binds tighter than Or, so this branch runs either for category "S" with a
            ' nonzero CuotaSindicalMonto and a company outside the listed keys, or for company
            ' "005" with any branch other than "005" regardless of category or parameter. VB
            ' And/Or evaluate every operand, so each Trim call always runs.
            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then

            ' These Ifs are independent, and any later match overwrites an earlier one. Company
            ' "001", excluding worker types beginning "SM", pays 3% of daily wage per DNOM day:
            ' 400 × 0.03 × 15 days = 180.
            If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * .Item("DNOM").Total
            End If
            ' Same formula at 2% for company "002": 400 × 0.02 × 15 = 120.
            If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.02) * .Item("DNOM").Total
            End If
            ' Company "003" has no worker-type filter and also counts vacation and DPEND days: 300
            ' × 0.03 × (10 + 3 + 2) = 135.
            If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                .Item("58").Total = (mTRABAJADOR.SueldoDiario * 0.03) * (.Item("DNOM").Total + .Item("DVAC").Total + .Item("DPEND").Total)
            End If
            ' Company "004" charges the fixed amount in the first period of the month, for every
            ' worker type except exactly "SMA".
            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio = True Then
                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
            End If
            ' At month end, company "004" charges again only if nothing was accumulated for "58"
            ' this month. If a period is both month start and month end, both Ifs assign the same
            ' amount.
            If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin = True Then
                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
            End If
            ' Company "005" with branch "005" pays once, in the month-end period; all other "005"
            ' branches took the fixed-amount branch above.
            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
            End If
            ' Company "006" uses 2% of daily wage per DNOM day with no worker-type filter.
            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                .Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * .Item("DNOM").Total
            End If
            ' Company "012" pays half of the value chosen into nUMA.
            If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                .Item("58").Total = nUMA / 2
            End If
        End If
    End With
Catch ex As Exception
    MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
End Try
End Function


''' <summary>
''' For companies "009" and "012", category "S" only. The monthly target is 69, split as 34.5 per
''' period, with the month-end period topping up any shortfall. Other workers keep their previous
''' Total.
''' </summary>
Public Function d_58A_SEGURO_VIDA_CROC_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
Try
    With mCONCEPTOS
        If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                If .Item("58A").Capturado Then
                    .Item("58A").Total = .Item("58A").Cap1
                ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                    .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                Else
                    .Item("58A").Total = 34.5
                End If
            End If
        End If
    End With
Catch ex As Exception
    MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
End Try
End Function
''' <summary>
''' Same scheme as 58A with a monthly target of 5 and 2.5 per period. For example, 2.5 accumulated
''' at month end yields 5 − 2.5 = 2.5.
''' </summary>
Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
Try
    With mCONCEPTOS
        If mTRABAJADOR.ClaveCompania.Trim = "009" Or mTRABAJADOR.ClaveCompania.Trim = "012" Then
            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                If .Item("58B").Capturado Then
                    .Item("58B").Total = .Item("58B").Cap1
                ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                    .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                Else
                    .Item("58B").Total = 2.5
                End If
            End If
        End If
    End With
Catch ex As Exception
    MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
End Try
End Function
''' <summary>
''' Canteen deduction. Total is reset to 0 first, so workers matching no branch end with zero
''' instead of a stale value.
''' </summary>
Public Function d_59_COMEDOREMPLEADOS_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

Try
    With mCONCEPTOS
        Dim mSALARIO As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
        .Item("59").Total = 0
        If .Item("59").Capturado = True Then
            If .Item("59").Cap1 <> 0 Then
                .Item("59").Total = .Item("59").Cap1
            ElseIf .Item("59").Cap2 <> 0 Then
                ' A nonzero Cap2 is multiplied by the Alimentos parameter: Cap2 = 5 with Alimentos
                ' = 30 gives 150.
                .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
            Else
                .Item("59").Total = 0
            End If
        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
            ' Category "C" workers who have no captured amount are charged the sum of concepts 40
            ' and 41, which must already hold their Totals.
            .Item("59").Total = .Item("40").Total + .Item("41").Total
        End If
    End With
Catch ex As Exception
    MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
End Try
End Function

''' <summary>
''' Reset to 0, then either the captured amount or, for category "S" at company "005" branch "005",
''' the SeguroVidaSindicato parameter. AndAlso skips the company test when the category does not
''' match.
''' </summary>
Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

Try
    With mCONCEPTOS
        .Item("60A").Total = 0
        If .Item("60A").Capturado Then
            .Item("60A").Total = .Item("60A").Cap1
        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005") Then
            .Item("60A").Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SeguroVidaSindicato
        End If
    End With
Catch ex As Exception
    MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
End Try
End Function

''' <summary>
''' Always overwrites Total and never checks Capturado: Cap1 counts days of daily wage and Cap2 adds
''' a flat amount, for example 400 × 2 + 100 = 900.
''' </summary>
Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
Try
    With mTRABAJADOR
        With mCONCEPTOS
            .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
        End With
    End With
Catch ex As Exception
    MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
End Try
End Function
''' <summary>
''' Copies Cap1 only when captured; otherwise Total keeps its prior value.
''' </summary>
Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

Try
    With mCONCEPTOS
        If .Item("63").Capturado Then .Item("63").Total = .Item("63").Cap1
    End With
Catch ex As Exception
    MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
End Try
End Function
''' <summary>
''' Same capture-only rule as 63: no computed default exists for this concept.
''' </summary>
Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

Try
    With mCONCEPTOS
        If .Item("65").Capturado Then .Item("65").Total = .Item("65").Cap1
    End With
Catch ex As Exception
    MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
End Try
End Function
Public Function d_65A_GASTOS_FUNERALES_( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mSALDOS As CLS_SALDOS_COLLECTION)

' A captured amount wins; otherwise category "S" workers at company "001" whose type is not
' exactly "SMA" are charged a flat 5.
Try
    With mCONCEPTOS
        If .Item("65A").Capturado Then
            .Item("65A").Total = .Item("65A").Cap1
        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" Then
            .Item("65A").Total = 5
        End If
    End With
Catch ex As Exception
    MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
End Try
End Function

''' <summary>
''' Capture-only: Total changes only when an amount was entered.
''' </summary>
Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
''' Capture-only, like 65B.
''' </summary>
Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
''' Capture-only, like 65B.
''' </summary>
Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
''' The housing insurance policy is charged only while concept 56 has a nonzero Total, so 56 must be
''' computed first. The nested With blocks end at mCONCEPTOS, so the bare .Item calls read that
''' collection.
''' </summary>
Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
Try
    With mPERIODO
        With mANUALES
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If mCONCEPTOS.Item("66").Capturado Then
                        ' A captured amount takes the first nonzero of Cap1, Cap2 and Cap3. When
                        ' all are zero, the Else copies Cap1, which yields 0.
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' Spreads PolizaSeguroInfonavit over the bimester. With a policy of 100
                        ' and 4 periods, each period charges 25. At bimester end the charge is the
                        ' remaining difference, for example 100 − 60 = 40. Once the accumulation
                        ' reaches the policy, the charge is 0.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If mPERIODO.IsBimestreFin Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        End With
    End With
Catch ex As Exception
    MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
End Try
End Function

''' <summary>
''' Capture-only: uncaptured periods leave Total as it was.
''' </summary>
Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
''' Capture-only, like 67.
''' </summary>
Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
''' Capture-only, like 67.
''' </summary>
Public Function d_68A_DESCUENTO_DENTISTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
''' Capture-only, like 67.
''' </summary>
Public Function d_69_DESCUENTO_TIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
''' Capture-only, like 67.
''' </summary>
Public Function d_70_SEGURO_AUTOMOVIL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
''' Capture-only, like 67.
''' </summary>
Public Function d_71D_DESCUENTO_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
''' Capture-only, like 67.
''' </summary>
Public Function d_72_FUNCIONARIOS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
''' Capture-only, like 67.
''' </summary>
Public Function d_73_CUOTA_REPOSICION_EQ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
''' Capture-only, like 67.
''' </summary>
Public Function d_74_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
''' Capture-only and separate from concept 59. Setting both 59 and 75 charges both totals.
''' </summary>
Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

Try
    With mCONCEPTOS
        If .Item("75").Capturado Then
            .Item("75").Total = .Item("75").Cap1
        End If
    End With
Catch ex As Exception
    MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
End Try
End Function


End Class
