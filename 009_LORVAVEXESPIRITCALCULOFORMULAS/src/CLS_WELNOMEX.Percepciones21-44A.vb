' These routines compute individual payroll concepts for one worker and period, all by changing
' CLS_CONCEPTO entries in the shared mCONCEPTOS collection, looked up by key. Most routines set a
' concept's Total from its captured inputs Cap1 to Cap3, or derive it from the daily wage, other
' concept totals or gPARAMS02 rates. They then split it into Exento and Gravado. Taxable parts are
' added into the accumulator concepts PGR1, PGR2 or PGR3, and some exempt parts into EXEN, in both
' cases with +=, so each routine should run once per calculation and after any concept it reads
' (DVIG, DVAC, DPEND, 01, 02). Exempt caps come from GetSalarioMinimo_ times 15 or 30, reduced in
' some routines by the year's accumulated exemption held in an annual collection. Every routine
' catches its own exceptions and shows them in a message box, so a failure leaves whatever updates
' were already made.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftCore.v5._2._5._2
Imports Espirit_INVERT
Imports System.Math
Imports ConsoftLogic.v5._2._5._2
Imports Procnasa.v5._2._5._2
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_ESPIRIT

Partial Public Class CLS_WELNOMEX
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
#Region "NUEVO PROCESO DE PERCEPCIONES"

#Region "PROYECTO NOMINA (FINE)"
    ''' <summary>
    ''' Computes concept 21 and splits it into an exempt part, capped at 15 times GetSalarioMinimo_
    ''' less what EX21 has already exempted this year, and a taxable excess that goes to PGR1; the
    ''' exempt amount is written to EX21 and then added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim xConcepto As CLS_CONCEPTO
                ' The 15-day exemption cap; for example, a GetSalarioMinimo_ of 100 gives 1500.
                Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' When the concept is not captured, Total keeps whatever value the collection
                ' already holds, and that value is still split below.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 And .Item("21").Cap2 <> 0 Then
                        ' Cap1 times the daily wage times the Cap2 percentage; for example, 10
                        ' days at a SueldoDiario of 200 with Cap2 of 25 gives 10 * 200 * 0.25 =
                        ' 500.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ' Cap3 is a direct amount, used only when Cap1 or Cap2 is zero; if all inputs
                    ' are zero, Total is left unchanged.
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                ' With an annual collection, the cap is reduced by the year's accumulated EX21;
                ' without one, the full 15-day cap is applied in the ElseIf below.
                If Not (mCONCEPTOSANUALES Is Nothing) Then
                    Dim aCONCEPTO As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim SueldoMinimo As Double
                    ' In the first period of the year the whole cap is available and the annual
                    ' accumulation is not read.
                    If mPERIODO.IsAnioInicio Then
                        SueldoMinimo = mSalarioMinimo
                    Else
                        SueldoMinimo = mSalarioMinimo - aCONCEPTO.AcumuladoAnual
                    End If

                    ' Clamping keeps an exhausted yearly cap from producing a negative exemption,
                    ' which would make Gravado exceed Total.
                    If SueldoMinimo < 0 Then
                        SueldoMinimo = 0
                    End If

                    ' The comparison is strict, so a Total equal to the remaining cap takes the
                    ' Else branch, where it is still fully exempt and PGR1 receives zero.
                    If SueldoMinimo > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' Example: a cap of 1500 with 1200 already exempted leaves 300; a Total of
                        ' 500 gives EX21 300, PGR1 += 200, Exento 300 and Gravado 200.
                        .Item("EX21").Total = SueldoMinimo
                        xConcepto = .Item("PGR1")
                        With xConcepto
                            .Total += mCONCEPTOS.Item("21").Total - SueldoMinimo
                        End With
                        .Item("21").Exento = SueldoMinimo
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                ElseIf mSalarioMinimo < .Item("21").Total And .Item("21").Total > 0 Then
                    .Item("EX21").Total = mSalarioMinimo
                    xConcepto = .Item("PGR1")
                    With xConcepto
                        .Total += mCONCEPTOS.Item("21").Total - mSalarioMinimo
                    End With
                    .Item("21").Exento = mSalarioMinimo
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                ' Runs on every path, so EXEN always grows by the exempt amount just stored in
                ' EX21.
                xConcepto = .Item("EXEN")
                With xConcepto
                    .Total += mCONCEPTOS.Item("EX21").Total
                End With
            End With
        Catch ex As Exception
            ' The error is only displayed; any concept fields already set in this call stay as
            ' they are.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 21A the same way as concept 21 but without any exemption: the whole Total
    ''' is taxable and is added to PGR1.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0 And .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' PGR1 is increased even when 21A is not captured, using the Total already held in
                ' the collection.
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("21A").Total
                End With
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount for concept 22, which is fully
    ''' taxable and added to PGR1; if all three are zero, the previous Total is kept and still
    ''' added.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("22").Total
                End With
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 23 either as the fixed amount in Cap1 or by prorating Cap2 over the DVIG
    ''' and DVAC day totals, which therefore must be computed first; the result is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    ' Cap2 is spread over 30 days; for example, Cap2 of 3000 with DVIG 14 and DVAC
                    ' 1 gives 100 * 15 = 1500.
                    .Item("23").Total = (.Item("23").Cap2 / 30) * (.Item("DVIG").Total + .Item("DVAC").Total)
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("23").Total
                End With
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 24 follows the same pattern as concept 22: the first nonzero captured input becomes
    ''' the amount, which is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("24").Total
                End With
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 24A uses the same first-nonzero input rule, is fully taxable, and is accumulated
    ''' into PGR1.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("24A").Total
                End With
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 27 takes its first nonzero captured input as the amount, treated as fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("27").Total
                End With
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 29 uses the same first-nonzero rule; the whole Total goes to Gravado and into PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("29").Total
                End With
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 from days or a fixed amount and splits it against a 30-day exemption cap
    ''' that is reduced by the year's accumulated EX30; the taxable excess goes to PGR2. It is
    ''' Overridable, so a derived class can replace this calculation.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then

                ' When captured, Cap1 counts days paid at the daily wage and Cap2 is a fixed
                ' amount; with neither, Total is reset to zero.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then    'DIAS
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as a number of days.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            ' mANUALES must not be Nothing here, unlike concept 21; otherwise the exception is
            ' caught and only shown.
            mSalarioMinimo -= mANUALES.Item("EX30").AcumuladoAnual
            ' IIf evaluates both arguments and returns Object, which converts back to Double; the
            ' result is the remaining cap clamped at zero.
            mSalarioMinimo = IIf(mSalarioMinimo < 0, 0, mSalarioMinimo)
            ' Example: a GetSalarioMinimo_ of 100 gives 3000; with 2000 already exempted, 1000
            ' remains, so a Total of 4000 gives EX30 1000, PGR2 += 3000, Exento 1000 and Gravado
            ' 3000.
            If mCONCEPTOS.Item("30").Total > mSalarioMinimo Then
                mCONCEPTOS.Item("EX30").Total = mSalarioMinimo
                With mCONCEPTOS.Item("PGR2")
                    .Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                End With

                mCONCEPTOS.Item("30").Exento = mSalarioMinimo
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                With mCONCEPTOS.Item("PGR2")
                    .Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                End With
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 31 from its captured inputs and splits it against a flat 15-day exemption
    ''' cap, with no annual reduction; the excess goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If not captured, the existing Total is split as is; if captured with all inputs
                ' zero, it is reset to zero.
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
                ' Example: a GetSalarioMinimo_ of 100 gives a 1500 cap, so a Total of 2000 puts
                ' 1500 in EX31 and adds 500 to PGR3.
                Dim mTopeExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("31").Total > mTopeExento Then
                    .Item("EX31").Total = mTopeExento
                    With .Item("PGR3")
                        .Total += mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total
                    End With
                    .Item("31").Exento = mTopeExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    With .Item("PGR3")
                        .Total += mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total
                    End With
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 31A uses the first nonzero captured input as the amount, which is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("31A").Total
                End With
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 31B follows the same rule as 31A: fully taxable and accumulated into PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("31B").Total
                End With
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 32B to Cap1 only when it is captured; Exento, Gravado and the accumulators are
    ''' not touched here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region
#Region "PROYECTO NOMINA (FABRICACION)"
    ''' <summary>
    ''' Computes concept 40 either from captured input or as a percentage of the combined totals of
    ''' concepts 01 and 02, which must be computed first; it is fully taxable, but no accumulator is
    ''' updated here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalMin As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS.Item("40")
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
                    ' Example: if 01 and 02 total 2000 and the applicable gPARAMS02 rate is 0.10,
                    ' the amount is 200.
                    Dim mSalario As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                    ' Only the first character of the trimmed TipoTrabajador is tested; "C"
                    ' selects the Cp rate, and any other value, including an empty one, selects
                    ' the Sp rate.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = mSalario * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = mSalario * gPARAMS02.PremioPuntualidadSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 41 the same way as concept 40 but with the attendance rates from gPARAMS02;
    ''' it sets Exento to zero and updates no accumulator.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalMin As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS.Item("41")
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
                    Dim mSalario As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                    ' A leading "C" selects the Cp rate; every other type, including an empty one,
                    ' gets the Sp rate.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = mSalario * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = mSalario * gPARAMS02.PremioAsistenciaSp
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROYECTO NOMINA (CORPORATIVO)"
    ''' <summary>
    ''' Computes concept 42, either from captured Cap1 alone or from days, daily wage and a rate
    ''' chosen by worker type, capped at a fixed amount; only the computed path fills EX42, Exento
    ''' and Gravado and adds to EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' On the captured path Cap2 and Cap3 are ignored, and Exento, Gravado,
                        ' EX42 and EXEN are left unchanged.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            Else
                                mCONCEPTOS.Item("42").Total = 0
                            End If
                        Else
                            Dim mTopeFondoAhorro As Double = (CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10) * (13 / 100)
                            mTopeFondoAhorro = mTopeFondoAhorro / 2
                            Dim mDiasDeceval As Double = mPERIODO.Dias
                            mTopeFondoAhorro = 1013.02 'esta cantidad es fija durante la vigencia del esquema actual de fondo de ahorro con fines fiscales
                            ' Assigning to Integer rounds the day total to the nearest whole
                            ' number, with halves going to the even number; for example, 14.5 days
                            ' becomes 14 and 15.5 becomes 16.
                            Dim DevengosFondoAhorro As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total
                            Dim TasaPorc As Double
                            ' This test is the reverse of concepts 40 and 41: "S" selects the Sp
                            ' rate, and any other type, including an empty one, gets the Cp rate.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                TasaPorc = gPARAMS02.FondoAhorroSp
                            Else
                                TasaPorc = gPARAMS02.FondoAhorroCp
                            End If
                            ' Example: a SueldoDiario of 300 for 15 days at a rate of 0.13 gives
                            ' 585, which is below 1013.02 and is kept; for 30 days it gives 1170,
                            ' which is capped at 1013.02.
                            Dim mFondoAhorro As Double = (mTRABAJADOR.SueldoDiario * (DevengosFondoAhorro) * TasaPorc)
                            If mFondoAhorro <= mTopeFondoAhorro Then
                                mFondoAhorro = (mTRABAJADOR.SueldoDiario * TasaPorc * (DevengosFondoAhorro))
                            Else
                                mFondoAhorro = mTopeFondoAhorro
                            End If
                            ' The whole amount is exempt, so Gravado becomes zero, and it is added
                            ' to EXEN rather than to any PGR accumulator.
                            mCONCEPTOS.Item("42").Total = mFondoAhorro
                            mCONCEPTOS.Item("EX42").Total = mFondoAhorro
                            With mCONCEPTOS.Item("EXEN")
                                .Total += mCONCEPTOS.Item("EX42").Total
                            End With
                            mCONCEPTOS.Item("42").Exento = mFondoAhorro
                            mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 42A from its first nonzero captured input, or leaves Total unchanged when it is
    ''' not captured; Exento and Gravado are both forced to zero, and no accumulator is updated.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 follows the same rule as 42A: Total comes from captured input when present, both
    ''' split fields are zeroed, and no accumulator changes.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44A's Total from captured input only; unlike 42A and 44, it leaves Exento and
    ''' Gravado as they were.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
#End Region

#End Region
End Class
