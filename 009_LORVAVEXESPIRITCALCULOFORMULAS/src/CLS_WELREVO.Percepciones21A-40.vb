' Computes a group of perception concepts for one worker in one pay period. Each function reads
' captured inputs (Capturado, Cap1 to Cap3) from the concept collection by code and writes that
' concept's Total, Exento and Gravado. Taxable amounts are added into shared accumulator concepts
' such as "PGR1", "PGR2" and "PERC", which are only ever incremented, so each function must run
' once per calculation. The concept collection and the global parameters in gPARAMS02 are the only
' shared state, and the punctuality premium reads totals that other concepts must already hold.
' Every function returns Nothing, since none has a Return.
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES_COMPARTIDAS
Imports System.Data.OleDb

Partial Public Class CLS_WELREVO
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is captured with both Cap1 and Cap2, the total is Cap1 days of daily salary
    ''' scaled by the Cap2 percentage. For example, Cap1=6, SueldoDiario=300 and Cap2=25 gives
    ''' 6*300*0.25=450. Otherwise a nonzero Cap3 is used as a fixed amount. If neither case applies,
    ''' Total keeps whatever value it already had.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("21A").Capturado Then
                        If mCONCEPTOS.Item("21A").Cap1 <> 0 AndAlso mCONCEPTOS.Item("21A").Cap2 <> 0 Then
                            ' .SueldoDiario resolves against mTRABAJADOR, the innermost With
                            ' target.
                            mCONCEPTOS.Item("21A").Total = mCONCEPTOS.Item("21A").Cap1 * .SueldoDiario * (mCONCEPTOS.Item("21A").Cap2 / 100)
                        ElseIf mCONCEPTOS.Item("21A").Cap3 <> 0 Then
                            mCONCEPTOS.Item("21A").Total = mCONCEPTOS.Item("21A").Cap3
                        End If
                    End If
                    ' This runs even when nothing was captured, so any Total already present is
                    ' still added to PGR1. The whole amount is taxable.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("21A").Total
                    mCONCEPTOS.Item("21A").Exento = 0
                    mCONCEPTOS.Item("21A").Gravado = mCONCEPTOS.Item("21A").Total - mCONCEPTOS.Item("21A").Exento
                End With
            End With
        Catch ex As Exception
            ' Any exception, such as a concept code missing from the collection, is shown and then
            ' swallowed. Changes made before the failure stay in the collection.
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture wins, in priority order Cap1, Cap2, Cap3. For example, Cap1=0,
    ''' Cap2=500 and Cap3=800 gives 500. When all three are zero, Total is left unchanged rather
    ''' than reset. The result is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same Cap1, Cap2, Cap3 priority as concept 22. The amount is entirely taxable and
    ''' accumulates into PGR1.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2
                ElseIf .Item("23").Cap3 <> 0 Then
                    .Item("23").Total = .Item("23").Cap3
                End If

                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-nonzero-capture rule, with no exemption, and adds the result to PGR1.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-nonzero-capture rule as concept 24, and the result is fully taxable in
    ''' PGR1.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If

                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 or Cap3 as the amount, marks all of it taxable and
    ''' adds it to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Unlike the neighbouring concepts, this amount is fully exempt. Gravado is forced to 0 and
    ''' nothing is added to PGR1. When not captured, the existing Total is still treated as exempt.
    ''' </summary>
    Public Function p_28I_InteresesFondoAhorro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("28I").Capturado Then
                    .Item("28I").Total = .Item("28I").Cap1
                End If
                .Item("28I").Exento = .Item("28I").Total
                .Item("28I").Gravado = 0

                ' The exempt amount is copied into the companion concept EX28I so that it is kept
                ' alongside the other exemption concepts.
                .Item("EX28I").Exento = .Item("28I").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28I_Concepto28I_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-nonzero-capture rule, so Cap1 beats Cap2, which beats Cap3. The full amount
    ''' is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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
    ''' The amount is Cap1 days times daily salary. When captured with Cap1 zero, a nonzero Cap2 is
    ''' taken as a fixed amount, and otherwise the total is zero. When not captured, Cap1 times
    ''' SueldoDiario is still applied. For example, 15 days at 300 gives 4500.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exemption ceiling is 30 daily UMA or 30 daily minimum wages, depending on
            ' Exento_UMA. From it, the exemption already used this year is subtracted, taken from
            ' EX30's annual accumulation in mANUALES.
            Dim vEXENCION As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The values are compared as strings. When ceiling and accumulated amount print
            ' identically, the remaining exemption is set to exactly zero instead of a tiny
            ' floating-point remainder.
            If CStr(vEXENCION) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                vEXENCION = 0
            Else
                vEXENCION -= mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' If the accumulated exemption exceeds the ceiling, the remainder is clamped to 0, so
            ' the whole payment becomes taxable.
            vEXENCION = IIf(vEXENCION <= 0, 0, vEXENCION)

            ' Worked example with UMA_Diario taken as 100: the ceiling is 3000, and accumulated
            ' 1000 leaves 2000. A Total of 5000 gives EX30=2000, PGR2 += 3000, Exento=2000 and
            ' Gravado=3000. A Total of 1500 falls to the else branch: all of it is exempt and PGR2
            ' grows by 0.
            If mCONCEPTOS.Item("30").Total > vEXENCION Then
                mCONCEPTOS.Item("EX30").Total = vEXENCION
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = vEXENCION
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount is the first nonzero capture. Its exemption ceiling is 15 days of UMA or minimum
    ''' wage, with no annual accumulation subtracted, so each call gets the full ceiling.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If

                Dim vEXENCION As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example with the ceiling taken as 1500: a Total of 4000 gives EX31=1500, PGR2 +=
                ' 2500 and Gravado=2500. A Total of 1000 is entirely exempt and adds 0 to PGR2.
                If .Item("31").Total > vEXENCION Then
                    .Item("EX31").Total = vEXENCION
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = vEXENCION
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the first-nonzero-capture rule, and the result is fully taxable in PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same Cap1, Cap2, Cap3 priority, and the full amount is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If

                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only Cap1 is considered, and only when captured. Otherwise the prior Total is kept and still
    ''' added to PGR1 as taxable.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If

                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, only Total is set, from Cap1. Exento and Gravado are not assigned here, and
    ''' no accumulator is updated.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS

                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The premium is Overridable. For the listed department keys and worker key, the whole
    ''' function does nothing: no total is set and nothing is added to PGR1 or PERC. Otherwise a
    ''' captured Cap1 is used directly. If nothing is captured, the amount is derived from the
    ''' worker type and the period's absences.
    ''' </summary>
    Public Overridable Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        ' And, not AndAlso, evaluates every comparison, so each key field must be
                        ' non-Nothing. Otherwise Trim throws and the catch below reports it.
                        If .ClaveDepartamento.Trim <> "0801" And .ClaveDepartamento.Trim <> "0901" And .ClaveDepartamento.Trim <> "1301" And .Clave.Trim <> "1375" Then
                            If mCONCEPTOS.Item("40").Capturado Then
                                mCONCEPTOS.Item("40").Total = mCONCEPTOS.Item("40").Cap1
                                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40").Total
                                mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("40").Total
                                mCONCEPTOS.Item("40").Exento = 0
                                mCONCEPTOS.Item("40").Gravado = mCONCEPTOS.Item("40").Total - mCONCEPTOS.Item("40").Exento
                            Else
                                Dim vEXENCION As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .TipoTrabajador.Trim = "CA" Or .TipoTrabajador.Trim = "CAA" Or .TipoTrabajador.Trim = "CBC" Or
                                    .TipoTrabajador.Trim = "CDA" Or .TipoTrabajador.Trim = "CFA" Or .TipoTrabajador.Trim = "CG" Or .TipoTrabajador.Trim = "CH" Or .TipoTrabajador.Trim = "CI" Then
                                    ' For this group, the premium is a rate applied to the sum of
                                    ' concepts 01, 02P, 05 and 20. Those totals must already be
                                    ' calculated. Example with a sum of 2000 and
                                    ' PremioPuntualidadCp taken as 0.1: the premium is 200.
                                    mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                                ElseIf .TipoTrabajador.Trim = "CB" Or .TipoTrabajador.Trim = "CBB" Or .TipoTrabajador.Trim = "CC" Or .TipoTrabajador.Trim = "CD" Or .TipoTrabajador.Trim = "CE" Or .TipoTrabajador.Trim = "CF" Then
                                    ' This group gets the same rate-based premium only when the
                                    ' absence count for the period's cut-off dates is below 2, so
                                    ' 0 or 1 absences qualify. Otherwise Total keeps its previous
                                    ' value.
                                    If fnGetFaltasPremioPuntualidadAsistencia(.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) < 2 Then
                                        mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                                    End If
                                End If

                                ' This is a separate If rather than ElseIf, but the types tested
                                ' here appear in neither list above, so at most one branch sets
                                ' Total. Types in no list leave Total unchanged, and it is still
                                ' added below.
                                If .TipoTrabajador.Trim = "SA" Or .TipoTrabajador.Trim = "SB" Then
                                    ' This group needs exactly zero absences, which is stricter
                                    ' than the fewer-than-2 rule above.
                                    If fnGetFaltasPremioPuntualidadAsistencia(.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal) = 0 Then
                                        If .ClavePuesto.Trim = "0605" Or .ClavePuesto.Trim = "0626" Then
                                            ' For these two position keys the rate is 6.66 per
                                            ' day, summed over the day concepts DVIG, DIAS and
                                            ' DPXP. Other positions get 4 per day. For example, 7
                                            ' days gives 46.62 or 28.
                                            mCONCEPTOS.Item("40").Total = 6.66 * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)
                                        Else
                                            mCONCEPTOS.Item("40").Total = 4 * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPXP").Total)
                                        End If
                                    End If
                                End If

                                ' The computed premium is fully taxable and is added to both PGR1
                                ' and PERC, matching the captured branch.
                                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40").Total
                                mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("40").Total
                                mCONCEPTOS.Item("40").Exento = 0
                                mCONCEPTOS.Item("40").Gravado = mCONCEPTOS.Item("40").Total - mCONCEPTOS.Item("40").Exento
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

End Class
