' Computes five payroll perception concepts for one worker. Each method reads captured values
' (Capturado, Cap1, Cap2) from the concept collection and writes Total, Exento and Gravado back
' into the same entries. Four of them also add their Total into the shared "PGR1" accumulator: 12,
' 13A and 14 always, and 11B only for positions outside its list. Because PGR1 is added to,
' running a method twice for the same worker and period counts the amount twice. Errors are shown
' in a message box with the method name, not rethrown, so values written before the failure stay
' in place.
Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

#Region "p_11B"
    Public Function p_11B_HorasTriples_SemanaAnterior(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                ' The position key is trimmed before matching, so padded keys still match. Workers
                ' whose key is in this list get no calculation, and 11B, HRSTRA and PGR1 are left
                ' untouched for them.
                Select Case Trim(mTRABAJADOR.ClavePuesto)

                    Case "003004", "091198", "123131", "031194", "003164", "003206", "123178", "123137",
                         "123197", "003016", "003201", "187001", "179186", "164094", "191002", "191001",
                         "164096", "123177", "159130", "031108", "003114", "003202", "130003", "130203",
                         "043003", "180003", "179178", "179159", "179188", "041007", "003018", "003019",
                         "003200", "031195", "179160", "123111", "091136", "003012", "117001", "003198",
                         "164095", "043205", "003085", "209006", "010207", "014190", "031107", "003209",
                         "204003", "010208", "043023", "043200", "071023", "010206", "010172", "003130",
                         "003208", "209007", "031192", "123176", "006034", "188008", "207008", "188007",
                         "095031", "123174", "123175", "117002", "123003", "123040", "160007", "160200",
                         "003135", "045151", "045200", "130146", "130200", "043173", "207007", "092139",
                         "041010", "003113", "90003", "003106", "187216", "202002", "094002", "122023",
                         "190004", "003005", "091199", "034153", "043208", "149175", "187010", "187210",
                         "034160", "041006", "117003", "072008", "164093", "014191", "179187", "179200"

                    Case Else
                        ' A positive amount in Cap2 wins over hours in Cap1. Example: daily wage
                        ' 400 and Cap1 = 2 give 400 / 8 = 50 per hour, times 3 = 150, times 2
                        ' hours = 300. HRSTRA records the hours only on the Cap1 path.
                        If .Item("11B").Cap2 > 0 Then
                            .Item("11B").Total = .Item("11B").Cap2
                        ElseIf .Item("11B").Cap1 > 0 Then
                            .Item("11B").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11B").Cap1
                            .Item("HRSTRA").Total = .Item("11B").Cap1
                        End If

                        'checa si la cantidad capturada es negativa.
                        If .Item("11B").Total < 0 Then
                            ' When neither capture is positive, Total keeps its earlier value. A
                            ' negative value is zeroed together with HRSTRA so it cannot lower
                            ' PGR1.
                            .Item("11B").Total = 0
                            .Item("HRSTRA").Total = 0
                        End If
                        .Item("PGR1").Total += .Item("11B").Total
                        .Item("11B").Exento = 0
                        ' Exento is fixed at zero, so Gravado always equals Total.
                        .Item("11B").Gravado = .Item("11B").Total - .Item("11B").Exento


                End Select

            End With

        Catch ex As Exception
            MessageBox.Show("p_11B_HorasTriples_SemanaAnterior : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_12"
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' Without a capture the existing Total is kept and still added to PGR1 below.
                If .Item("12").Capturado Then

                    .Item("12").Total = .Item("12").Cap1

                End If

                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_13"
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                ' This concept needs both a capture and a nonzero Cap1, so a negative Cap1 is
                ' taken as is. Unlike its neighbours it never adds into PGR1.
                If mCONCEPTOS.Item("13").Capturado = True Then

                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then

                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1

                    End If

                End If

                .Item("13").Exento = 0.0
                ' Gravado is set straight to Total, which matches Total minus a zero Exento.
                .Item("13").Gravado = .Item("13").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_13A"
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' This follows the same pattern as concept 12: Cap1 is copied only when captured.
                If .Item("13A").Capturado Then

                    .Item("13A").Total = .Item("13A").Cap1

                End If

                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_14"
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR

                'con capturados
                With mCONCEPTOS

                    ' Cap1 counts days: Total = daily wage × days, e.g. 400 × 3 = 1200. Cap2 is
                    ' taken as a direct amount only when Cap1 is zero. Both tests use <> 0, so
                    ' negative captures pass through.
                    If .Item("14").Capturado Then
                        'esta capturado
                        If .Item("14").Cap1 <> 0 Then
                            'Tiene Monto Capturado 1
                            .Item("14").Total = mTRABAJADOR.SueldoDiario * .Item("14").Cap1
                        ElseIf .Item("14").Cap2 <> 0 Then
                            .Item("14").Total = .Item("14").Cap2
                        End If

                    End If
                    ' This runs whether or not the concept was captured, so any prior Total is
                    ' carried into PGR1.
                    .Item("PGR1").Total += .Item("14").Total
                    .Item("14").Exento = 0
                    .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
