' Computes the totals of payroll deduction concepts, one method per concept code, as members of
' the partial CLS_CRYSTAL class. Each method reads the worker, the period, the current concept
' collection and, for some, annual accumulated concepts, then writes the result into the Total of
' the concept with its code, so the caller sees the result through the shared collection. Captured
' values (Capturado, Cap1 to Cap3) usually take precedence over the rule-based amounts, and
' amounts come from gPARAMS02. Several methods read totals of other concepts (DNOM, DVAC, DPEND,
' 40, 41, 56), so those must be computed first. Any exception is shown in a message box, and
' assignments made before it stay in place.
Option Strict Off

Imports System
Imports Microsoft
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.DATOS.PERSISTENCIA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 as the total. For example, Cap1 = 0, Cap2 =
    ''' 150 and Cap3 = 80 give 150. If all three are zero, Total is not touched and keeps whatever
    ''' value it already had.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Works out the concept 58 amount from the worker's category, company code, branch, worker
    ''' type and period position. Captured input wins, and the fixed gPARAMS02.CuotaSindicalMonto or
    ''' a percentage of daily salary times days applies otherwise.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                With mPERIODO

                    With mTRABAJADOR

                        With mANUALES
                            ' Read from the global parameters up front. It is used only by the
                            ' company "012" rule below.
                            Dim vr_SALARIOMINIMOZONA_ As Double = gPARAMS02.SalarioMinimoZona

                            ' A captured concept replaces every rule below with Cap1, even when
                            ' Cap1 is zero.
                            If mCONCEPTOS.Item("58").Capturado Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (mTRABAJADOR.ClaveCompania.Trim <> "001" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "004" And mTRABAJADOR.ClaveCompania.Trim <> "006" And mTRABAJADOR.ClaveCompania.Trim <> "012") Or (mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim <> "005") Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                ' Mid(..., 1, 2) tests the first two characters of the trimmed
                                ' type, so any type starting with "SM" is excluded here and is
                                ' left to d_77_CUOTA_SINDICAL_MUSICOS_. For example, SueldoDiario
                                ' 300 with DNOM 7 gives 300 × 0.03 × 7 = 63.
                                If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "002" And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 2) <> "SM" Then
                                    mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                End If
                                ' Company "003" counts the days of DNOM, DVAC and DPEND together.
                                ' For example, with 5 + 2 + 0 = 7 days and SueldoDiario 300, the
                                ' total is 300 × 0.03 × 7 = 63.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                    mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.03 * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                                End If
                                ' For company "004", the flat amount is charged in the period that
                                ' opens the month.
                                If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mPERIODO.IsMesInicio Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                                ' This also charges the flat amount at month end, but only if
                                ' nothing has accumulated in concept 58 this month. If a period is
                                ' both start and end of the month, both blocks assign the same
                                ' amount. Because And does not short-circuit, mANUALES is
                                ' consulted for every worker who reaches this line.
                                If mTRABAJADOR.ClaveCompania.Trim = "004" And mTRABAJADOR.TipoTrabajador.Trim <> "SMA" And mANUALES.Item("58").AcumuladoMensual = 0 And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                                ' Company "005" at branch "005" is charged only in the period that
                                ' closes the month.
                                If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" And mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                    mCONCEPTOS.Item("58").Total = mTRABAJADOR.SueldoDiario * 0.02 * mCONCEPTOS.Item("DNOM").Total
                                End If
                                ' Charges half the zone minimum salary. For example, a
                                ' SalarioMinimoZona of 200 gives 100.
                                If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                    mCONCEPTOS.Item("58").Total = vr_SALARIOMINIMOZONA_ / 2
                                End If
                            End If

                        End With

                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies only to category "S" workers of companies "009" and "012". Workers who do not
    ''' qualify keep their existing Total.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS


                With mANUALES

                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58A").Capturado Then
                                        mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then
                                        mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                    Else
                                        ' Reached for periods other than month end, and also at
                                        ' month end once 69 or more has accumulated. In both cases
                                        ' the charge is the per-period 34.5.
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
    ''' Follows the same structure as d_58A_SEGURO_VIDA_CROC_, with a monthly figure of 5 and a
    ''' per-period charge of 2.5.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS


                With mANUALES

                    With mPERIODO
                        With mTRABAJADOR
                            If .ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012" Then

                                If .CategoriaFactor.Trim = "S" Then
                                    If mCONCEPTOS.Item("58B").Capturado Then
                                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                    ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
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
    ''' <summary>
    ''' Takes a captured amount or quantity first. Otherwise it mirrors the sum of concepts 40 and
    ''' 41 for category "C" workers and for company "009".
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vr_SALARIOMINIMO_ As Double
        Try

            With mCONCEPTOS

                With mTRABAJADOR

                    vr_SALARIOMINIMO_ = gPARAMS02.SalarioMinimoDf
                    ' Resetting to zero first ensures that a worker who matches no rule ends with
                    ' 0 rather than a stale value from an earlier calculation.
                    mCONCEPTOS.Item("59").Total = 0

                    If mCONCEPTOS.Item("59").Capturado Then
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        ElseIf mCONCEPTOS.Item("59").Cap2 <> 0 Then
                            ' Cap2 is treated as a quantity priced at gPARAMS02.Alimentos. For
                            ' example, 3 × 50 gives 150.
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If

                    Else
                        ' This needs concepts 40 and 41 to be computed already. Both conditions
                        ' assign the same sum, so a worker who meets both gets the same result.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                        End If
                        If .ClaveCompania.Trim = "009" Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("40").Total + mCONCEPTOS.Item("41").Total
                        End If
                    End If


                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reset to zero, then set from the captured Cap1 or from the gPARAMS02.SeguroVidaSindicato
    ''' amount.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                With mTRABAJADOR

                    mCONCEPTOS.Item("60A").Total = 0

                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    ' Only category "S" workers at company "005", branch "005" get the parameter
                    ' amount. AndAlso skips the company and branch test for other categories.
                    ElseIf .CategoriaFactor.Trim = "S" AndAlso (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005") Then
                        mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If

                End With

            End With



        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Always overwrites the total as days times daily salary plus a fixed amount. For example,
    ''' SueldoDiario 300, Cap1 2 and Cap2 100 give 700. With both captures at zero, the total is 0.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("61").Cap1 + mCONCEPTOS.Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-nonzero-capture rule as concept 56C, leaving Total unchanged when all
    ''' three captures are zero.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 takes precedence. Otherwise a fixed 5 applies to category "S" workers of
    ''' company "001" whose type is not "SMA". Any other worker keeps the prior Total, because there
    ''' is no reset.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    ElseIf .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                        mCONCEPTOS.Item("65A").Total = 5
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 only when the concept is captured. Otherwise Total is left as it was.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 only when captured, with no reset, so an uncaptured concept keeps its previous
    ''' Total.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 only when captured. Otherwise Total is untouched.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Depends on concept 56 being calculated first, because a zero 56 total forces this concept to
    ''' zero whatever has been captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        If mCONCEPTOS.Item("56").Total = 0 Then
                            mCONCEPTOS.Item("66").Total = 0
                        Else
                            ' Captured values cascade through Cap1, Cap2 and Cap3 to the first
                            ' nonzero one. The final Else assigns Cap1, which at that point is
                            ' zero.
                            If mCONCEPTOS.Item("66").Capturado Then
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' Without capture, the bimonthly gPARAMS02.PolizaSeguroInfonavit
                                ' is spread over the periods of the bimester. Once the accumulated
                                ' amount reaches the policy figure, nothing more is charged.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' The last period of the bimester charges the remainder, so
                                    ' rounding or missed periods are absorbed there. For example,
                                    ' a policy of 120 with 100 already accumulated gives 20.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    Else
                                        ' For example, a policy of 120 over 4 PeriodosBimestre
                                        ' gives 30 per period.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 only when captured. Otherwise Total is left unchanged.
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
    ''' Copies Cap1 only when captured, with no reset or fallback.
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
    ''' Copies Cap1 only when captured. Otherwise the existing Total remains.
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
    ''' Copies Cap1 only when captured. Otherwise the existing Total remains.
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
    ''' Copies Cap1 only when captured. Otherwise the existing Total remains.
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
    ''' Copies Cap1 only when captured. Otherwise the existing Total remains.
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
    ''' Copies Cap1 only when captured. Otherwise the existing Total remains.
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
    ''' Copies Cap1 only when captured. Otherwise the existing Total remains.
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
    ''' Copies Cap1 only when captured. Otherwise the existing Total remains.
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
    ''' Copies Cap1 only when captured. Otherwise the existing Total remains.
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
    ''' <summary>
    ''' Covers worker types starting with "SM", the same types that d_58_CUOTA_SINDICAL_ skips for
    ''' companies "001" and "002".
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    ElseIf Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                        If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                            ' For example, SueldoDiario 300 with DNOM 7 gives 300 × 0.05 × 7 =
                            ' 105. This needs DNOM to be computed first.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                        End If
                        If .ClaveCompania.Trim = "004" Then
                            ' Company "004" is charged a fixed 284 per period. "SM" types in any
                            ' other company keep their prior Total.
                            mCONCEPTOS.Item("77").Total = 284
                        End If
                    End If
                End With


            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 only when captured. Otherwise Total keeps its earlier value.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

End Class
