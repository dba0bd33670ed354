' Holds one part of the CLS_REEF formula class: rules that each fill in the Total of one concept
' code in the concept collection passed in, from that concept's captured values (Cap1 to Cap3,
' Capturado), the worker's data, the period's days or values in gPARAMS02. Most rules follow one
' of two patterns: take the first nonzero capture slot, or copy Cap1 only when the concept is
' marked captured. A few derive the amount from the daily salary or from other concepts' totals,
' so those other totals must already be set. The rounding rule changes the pay total and DEDU and
' so depends on them being final. None of the functions returns a value; every result is written
' into a concept's Total.
Option Strict Off
Option Explicit On


Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CMM = LORVAVEX.COMUN.MODELO
Imports VB = Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.REGLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.Funciones


Partial Public Class CLS_REEF
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "reglas"


    ''' <summary>
    ''' When captured, the typed Cap1 is the amount. Otherwise a fixed amount from
    ''' gPARAMS02.SeguroVidaSindicato applies only to workers whose trimmed type is exactly "SA" and
    ''' whose DVIG + DVAC + DPEND totals sum above zero. In every other case Total keeps whatever it
    ''' held before the call.
    ''' </summary>
    Function d_60_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0
                    End If
                    ' Leaving here keeps a captured amount, including a captured zero, from being
                    ' replaced by the automatic amount below.
                    Exit Function
                End If


                ' The comparison is case-sensitive, so "sa" does not match. The day totals must
                ' already be computed, or the sum reads stale values.
                If mTRABAJADOR.TipoTrabajador.Trim() = "SA" Then
                    If .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total > 0 Then
                        .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End If


            End With
        Catch ex As Exception
            ' Errors are shown to the user and then passed on, so the caller learns of the
            ' failure instead of going on with whatever Total held.
            MessageBox.Show("d_60_SEGVIDAMONT_() : " & ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero slot wins, checked in the order Cap1, Cap2, Cap3. For example, Cap1 = 0,
    ''' Cap2 = 150, Cap3 = 80 gives Total = 150. Negative values count as nonzero. If all three are
    ''' zero, Total is not reset and keeps its earlier value.
    ''' </summary>
    Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If

            End With
        Catch ex As Exception
            ' Unlike the SEGVIDAMONT rule, this catch does not rethrow, so the caller goes on with
            ' whatever Total held when the error occurred.
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same Cap1-then-Cap2-then-Cap3 choice as the 60A rule, on concept 60B.
    ''' </summary>
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' There is no Capturado check, so Total is overwritten on every call. Cap1 is multiplied by
    ''' the daily salary and Cap2 is added as a flat amount. For example, SueldoDiario 300, Cap1 2
    ''' and Cap2 50 give 650. With both slots at zero, Total becomes 0.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("61").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("61").Cap1 + mCONCEPTOS("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a positive Cap1 is taken; zero or a negative Cap1 sets Total to 0. Capturado is not
    ''' consulted, so this rule always overwrites Total.
    ''' </summary>
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("62").Cap1 > 0 Then
                mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1
            Else
                mCONCEPTOS("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Acts only when the concept is marked captured, and then a zero Cap1 clears Total. When it is
    ''' not captured, Total is left as it was.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured concept takes Cap1. Otherwise the amount is derived from a daily base, a 0.2
    ''' factor and the period's days, but only for workers with a non-blank Referencia.
    ''' </summary>
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim UMA As Double
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    ' The daily base is selected only when AplicaUma is exactly "SI"
                    ' (case-sensitive, not trimmed); any other value selects SalarioMinimoDf. IIf
                    ' evaluates both arguments, so both parameters are read either way.
                    UMA = CDbl(IIf(.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' A blank Referencia leaves Total as it was, even though the base was already
                    ' picked.
                    If mTRABAJADOR.Referencia.Trim() = "" Then Exit Function
                    ' For example, a base of 100 over a 15-day period gives 100 × 0.2 × 15 = 300.
                    .Item("65").Total = UMA * 0.2 * mPERIODO.Dias
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same captured-only copy of Cap1 as 64A. A captured zero clears Total, and an
    ''' uncaptured concept is left untouched.
    ''' </summary>
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes Total. When all are zero, the earlier Total
    ''' stays.
    ''' </summary>
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Like the 61 rule but with the operands in the other order: days in Cap1 times the daily
    ''' salary, plus Cap2. For example, Cap1 3, SueldoDiario 200 and Cap2 0 give 600. It always
    ''' overwrites Total.
    ''' </summary>
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("65C").Total = mCONCEPTOS("65C").Cap1 * mTRABAJADOR.SueldoDiario + mCONCEPTOS("65C").Cap2
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same slot-priority rule as the other Cap1..Cap3 concepts, here for 65D.
    ''' </summary>
    Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The slot-priority rule for 65E; a value in Cap1 hides anything typed in Cap2 or Cap3.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The slot-priority rule for 65F; with all slots zero, nothing is written.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The slot-priority rule for 65G.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The slot-priority rule for 65H.
    ''' </summary>
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This captured-only rule for 65I behaves the same as the one for 65A.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This captured-only rule for 65J behaves the same as the one for 65A.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Depends on concept 56 having been computed first. A zero total in 56 forces this concept to
    ''' 0 whatever was captured. A nonzero total in 56 lets a captured concept take its first
    ''' nonzero slot, and an uncaptured one takes the fixed amount 13.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' Reached only when all three slots are zero, so Total ends at zero
                            ' here.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        .Item("66").Total = 13
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The slot-priority rule for 66A.
    ''' </summary>
    Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The slot-priority rule for 66B.
    ''' </summary>
    Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The slot-priority rule for 66C.
    ''' </summary>
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This rule receives a saldos collection as well but does not read it; it applies the
    ''' slot-priority rule to 67.
    ''' </summary>
    Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The slot-priority rule for 68.
    ''' </summary>
    Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The slot-priority rule for 69.
    ''' </summary>
    Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Cap1 <> 0 Then
                    .Item("69").Total = .Item("69").Cap1
                ElseIf .Item("69").Cap2 <> 0 Then
                    .Item("69").Total = .Item("69").Cap2
                ElseIf .Item("69").Cap3 <> 0 Then
                    .Item("69").Total = .Item("69").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only on a captured concept. Cap1 holds hours, each priced at one eighth of the daily
    ''' salary, and takes priority over Cap2, which is a direct amount. For example, SueldoDiario
    ''' 400 and Cap1 3 give 400 / 8 × 3 = 150. Both slots at zero give 0.
    ''' </summary>
    Function d_79_HorasNoLaboradas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lCon As CLS_CONCEPTO
        Try
            lCon = mCONCEPTOS("79")

            With lCon
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = (mTRABAJADOR.SueldoDiario / 8) * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_79_HorasNoLaboradas() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the pay total for the worker's payment type (TOTA, CHEQ or TARJ) to a whole number.
    ''' The removed fraction goes into REDO and is added to DEDU. It expects those totals to be
    ''' final already. A second call finds the total already whole, sets REDO to 0 and adds nothing
    ''' more to DEDU.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lRedo As Double
        Dim lConRedo As Double
        Dim lCon As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                ' The payment type is trimmed and upper-cased, so "efectivo " matches. A type
                ' other than the three handled leaves REDO, DEDU and the totals unchanged.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then 'Efectivo
                    ' Math.Round with no mode rounds halves to even, so 1234.5 becomes 1234 while
                    ' 1235.5 becomes 1236.
                    lRedo = Math.Round(.Item("TOTA").Total, 0)
                    ' REDO is the original total minus the rounded one. For example, 1234.56
                    ' rounds to 1235, leaving −0.44, which lowers DEDU by 0.44. A total of 1234.40
                    ' leaves +0.40.
                    lConRedo = .Item("TOTA").Total - lRedo
                    ' Rounding to cents removes floating-point residue from the subtraction, such
                    ' as −0.4399999 becoming −0.44.
                    lConRedo = Math.Round(lConRedo, 2)

                    .Item("REDO").Total = lConRedo
                    .Item("TOTA").Total = lRedo
                    lCon = .Item("DEDU")
                    lCon.Total = lCon.Total + .Item("REDO").Total

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then 'Cheque
                    ' The cheque branch mirrors the cash branch but works on the CHEQ total.
                    lRedo = Math.Round(.Item("CHEQ").Total, 0)
                    lConRedo = .Item("CHEQ").Total - lRedo
                    lConRedo = Math.Round(lConRedo, 2)
                    .Item("REDO").Total = lConRedo
                    .Item("CHEQ").Total = lRedo
                    lCon = .Item("DEDU")
                    lCon.Total = lCon.Total + .Item("REDO").Total
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then 'Tarjeta
                    ' The card branch mirrors the cash branch but works on the TARJ total.
                    lRedo = Math.Round(.Item("TARJ").Total, 0)
                    lConRedo = .Item("TARJ").Total - lRedo
                    lConRedo = Math.Round(lConRedo, 2)
                    .Item("REDO").Total = lConRedo
                    .Item("TARJ").Total = lRedo
                    lCon = .Item("DEDU")
                    lCon.Total = lCon.Total + .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region " ---- Imss (Seguro) intercaladas ---- "

    ''' <summary>
    ''' Copies Cap1 only for a captured concept, a zero included. When it is not captured, Total
    ''' keeps its earlier value.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same captured-only copy as DAGU, here for DPTU.
    ''' </summary>
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
