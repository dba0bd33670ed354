' Calculates one worker's payroll earnings, one concept code per function, working on the concept
' collection passed in. Each function sets the concept's Total from captured values (Cap1–Cap3) or
' from a formula. It then splits that Total into Exento and Gravado. Many functions also add
' taxable money onto the shared accumulator entries "PGR1" or "PGR2" in the same collection with
' +=, so calling one twice for the same worker counts it twice. Exemption caps come from the
' global gPARAMS02 daily UMA or minimum-wage values. An exception is shown in a message box
' instead of being passed to the caller, which can leave the collection partly updated.
Imports System.Net.Mail
Imports System.Math
Imports System.Data.SqlClient
Imports System.IO.Directory
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading.Thread
Imports System.Collections.CollectionBase

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_COMUN
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES_EXCEL
Imports LORVAVEX.ESPIRIT.MOD_CONEXION
Imports LORVAVEX.ESPIRIT.MOD_CRYSTAL_REPORT
Imports LORVAVEX.ESPIRIT.MOD_CONFIG_REPORTES_CRYSTAL
Imports LORVAVEX.ESPIRIT.MOD_STORE_PROCEDURES


Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO
    ''' <summary>
    ''' Total is replaced only when the concept is captured; it is not cleared first, so an
    ''' uncaptured 27B keeps whatever Total the collection already held, and that value is added to
    ''' PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                ' Adds onto whatever PGR1 already holds; PGR1 builds up over all the functions
                ' that feed it.
                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 27B, except Total is zeroed first, so an uncaptured concept contributes 0 to
    ''' PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                .Item("PGR1").Total += .Item("27D").Total

                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike its neighbours, this bonus is never added to PGR1 or PGR2; only its own Total, Exento
    ''' and Gravado are set.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works on the same "29" entry as p_29_BONO_ but ignores Capturado and takes the first
    ''' non-zero of Cap1, Cap2, Cap3. If all three are zero, Total keeps its current value and that
    ''' is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is a number of days multiplied by SueldoDiario and Cap2 is a direct
    ''' amount; when not captured, Cap1 is always taken as days. The exempt part is limited by what
    ''' remains of a 30-day cap for the year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("30").Capturado Then

                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' The yearly cap is 30 daily UMA or 30 daily minimum wages, chosen by the
                ' concept's Exento_UMA flag. For example, a daily value of 100 gives 3000.
                Dim SMG_BASE As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The accumulated exempt amount for the year (EX30 in the annual collection) is
                ' taken off the cap. The values are compared as strings, so an exact textual match
                ' gives 0 remaining. Example: 3000 cap − 1200 accumulated = 1800 still exemptible.
                If CStr(SMG_BASE) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    SMG_BASE = 0
                Else
                    SMG_BASE = SMG_BASE - mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' If earlier payments already went over the cap, the remainder would be negative,
                ' so it is clamped to 0 and everything this period becomes taxable.
                SMG_BASE = IIf(SMG_BASE <= 0, 0, SMG_BASE)

                ' With 1800 remaining and a Total of 2500, EX30 and Exento become 1800, Gravado
                ' becomes 700, and 700 is added to PGR2. In the else branch the whole Total is
                ' exempt and PGR2 gains 0.
                If .Item("30").Total > SMG_BASE Then
                    .Item("EX30").Total = SMG_BASE
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = SMG_BASE
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Aguinaldo paid in ordinary payroll. The exempt cap is a flat 30 daily UMA or minimum wages,
    ''' not reduced by the year's accumulation. No amount is added to PGR2 here.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                Dim SMG_BASE As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                ' The number of days in the month of the period's start date; only a 31-day month
                ' can trigger the extra month-end day below.
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim IsMesFin, feNacido As Integer
                ' When captured, Cap1 is taken as the amount itself, not as days as in
                ' p_30_AGUINALDO_.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1

                    ' A Total exactly equal to the cap goes to the else branch: Exento equals the
                    ' cap and Gravado is 0, the same result as the first branch.
                    If SMG_BASE > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = SMG_BASE
                        .Item("30").Gravado = .Item("30").Total - SMG_BASE
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                Else

                    IsMesFin = 0
                    ' Adds one extra day only when every condition holds: a 31-day month, a
                    ' category starting with "Q", a period flagged as month end, a worker type
                    ' starting with "C", and PagoConfianza enabled. VB's And does not
                    ' short-circuit, so every operand is evaluated.
                    If DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        IsMesFin = 1
                    End If

                    ' The completed years of service plus one: hired in one year and paid in the
                    ' next before the anniversary gives 1. It must match the antiguedad values stored
                    ' in the table.
                    feNacido = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Looks up the aguinaldo days for the worker's type and length of service in
                    ' the in-memory table; single quotes in the type are doubled so the Select
                    ' filter string stays valid.
                    Dim FilasA() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & feNacido & "'")
                    Dim diasAguinaldo As Double
                    ' Converts yearly aguinaldo days into a per-day fraction, e.g. 15 / 365 ≈
                    ' 0.0411. With no matching row the fraction stays 0 and the computed Total is
                    ' 0.
                    If FilasA.Length > 0 Then diasAguinaldo = CInt(FilasA(0)!dias_aguinaldo) / 365

                    ' Overwrites Cap1 with the per-day fraction, so after this call Cap1 holds a
                    ' rate and not a captured value.
                    .Item("30").Cap1 = diasAguinaldo
                    ' Pays the fraction for each day worked (DNOM + DPEND + the extra day).
                    ' Example: 0.0411 × (15 + 0 + 1) × 500 ≈ 328.77.
                    .Item("30").Total = diasAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + IsMesFin) * mTRABAJADOR.SueldoDiario

                    If SMG_BASE > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = SMG_BASE
                        .Item("30").Gravado = .Item("30").Total - SMG_BASE
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' PTU. When captured, the first non-zero of Cap1–Cap3 becomes Total, or 0 if all are zero;
    ''' when not captured, the existing Total is used unchanged.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If

                End If

                ' The exempt cap is 15 daily UMA or minimum wages for each call, with no deduction
                ' for earlier PTU payments in the year.
                Dim SMG_BASE As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Any amount above the cap is taxable and is added to PGR2; at or below the cap
                ' the whole Total is exempt and PGR2 gains 0.
                If .Item("31").Total > SMG_BASE Then
                    .Item("EX31").Total = SMG_BASE
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = SMG_BASE
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 27B: an uncaptured 31A is not cleared, so its existing Total is added to
    ''' PGR1, all of it taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured amounts come from Cap1, then Cap2, or 0; an uncaptured entry keeps its existing
    ''' Total.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                ' Unlike most flat concepts, the full amount goes to PGR2 rather than PGR1, and
                ' all of it is taxable.
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Punctuality bonus. A captured value is used as is; otherwise a rate from gPARAMS02 is
    ''' applied to days, chosen by the worker's category, and capped. The result is fully taxable
    ''' and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                'Verifica si el sl_dia y smg_topado Es aplicable.

                Dim U_Dia As Double
                ' AplicaUma is compared with the text "SI"; any other value selects the minimum
                ' wage.
                U_Dia = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim U_Mes As Double
                U_Mes = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim D_normal As Double = .Item("DNOM").Total

                ' The cap is one daily unit per nominal day, e.g. 100 × 15 DNOM = 1500; it applies
                ' only to computed values, not captured ones.
                Dim Limite As Double = U_Dia * D_normal

                With .Item("40")
                    ' The first non-zero captured field wins, in the order Cap1, Cap2, Cap3.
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

                        ' Category "C" uses the Cp/Cc parameters and every other category uses
                        ' Sp/Sc. In both, a percentage rate is checked before a fixed amount. If
                        ' neither parameter is positive, Total keeps its prior value before the
                        ' cap.
                        If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then

                            ' The days paid are vigentes minus absences plus pending days. With a
                            ' daily unit of 100, Cp 0.1 and 15 − 1 + 0 days, Total = 100 × 0.1 ×
                            ' 14 = 140.
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                'Estos factores varian con la compañia..
                                .Total = U_Dia * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)

                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then

                                ' A positive Cc is a fixed amount, not scaled by days, unlike the
                                ' Sc branch.
                                .Total = gPARAMS02.PremioPuntualidadCc

                            End If
                        Else

                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = U_Dia * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Sc is treated as a 15-day amount spread per day: Sc 300 gives 20
                                ' a day, so 14 days give 280.
                                .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                            End If


                        End If

                        ' Computed bonuses at or above the limit are cut down to the limit.
                        If .Total >= Limite Then
                            .Total = Limite
                        End If

                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Second punctuality bonus. A captured value comes from Cap1; otherwise fixed amounts are set
    ''' by company and position codes. If no code matches, Total keeps its existing value, which is
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS _
                                           , mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else

                    Dim vfaltas As Double
                    ' Absences net of DIAST, floored at 0; any positive value cancels the company
                    ' "001" amounts below.
                    vfaltas = .Item("DAUS").Total - .Item("DIAST").Total
                    vfaltas = IIf(vfaltas < 0, 0, vfaltas)

                    ' Position codes are matched on their leading characters after trimming: three
                    ' characters here, two for "32".
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        'Director general
                        .Item("40B").Total = 300
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        'MARKETING
                        .Item("40B").Total = 200
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        'vendedor TIENDAS
                        .Item("40B").Total = 200
                    End If

                    ' Runs after the three amount rules, so absences zero the bonus for those
                    ' positions whatever amount was set.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If vfaltas > 0 Then .Item("40B").Total = 0
                    End If


                    ' Checked after the absence rule, so this company "005" amount is paid even
                    ' when the worker has absences.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        'MARKETING
                        .Item("40B").Total = 100
                    End If

                End If

                ' Adds the full bonus to PGR1. The whole amount is taxable, since Exento is set to
                ' 0.
                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

End Class
