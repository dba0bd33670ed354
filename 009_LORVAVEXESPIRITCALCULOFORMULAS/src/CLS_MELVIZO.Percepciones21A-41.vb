' Computes a worker's perception concepts for one payroll period. Each method reads the captured
' values Cap1 to Cap3 of one concept in the shared CLS_COLLECTION_CONCEPTOS and writes Total,
' Exento and Gravado back into that same collection. Most methods add their whole Total to the
' running PGR1 accumulator as fully taxed. The year-end and profit-sharing payments instead split
' off an exempt part into EX30 or EX31 and add only the taxed remainder to PGR2. Accumulators grow
' with +=, so calling a method twice on the same collection counts its Total twice; methods that
' read DVIG, DPEND, 01, 02P, 05 or 20 depend on those totals already being set, and no method sets
' a return value.
Imports System.Data.OleDb

Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO


    ''' <summary>
    ''' When the concept is captured, Cap1 is read as a number of days and Cap2 as a percentage of
    ''' the daily salary. For example, Cap1=6, SueldoDiario=400 and Cap2=25 give 6*400*0.25=600.
    ''' Cap3 is used as a fixed amount only when Cap1 or Cap2 is zero. If nothing applies, or the
    ''' concept is not captured, Total keeps the value it had on entry, and that value is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If

                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("21A").Total

                ' Nothing of this concept is exempt, so Gravado always equals Total. The same two
                ' steps close every fully taxed method below.
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and swallowed. The caller then continues
            ' with whatever totals were already written before the failure, including a partial
            ' PGR1 increment.
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero value in the order Cap1, Cap2, Cap3 as a fixed amount, without
    ''' checking Capturado. If all three are zero, Total stays as it was on entry and is still added
    ''' to PGR1.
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

                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept is recalculated. Cap1 acts as a daily amount multiplied by the
    ''' summed DVIG and DPEND totals, while Cap2 or Cap3 are fixed amounts.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                If .Item("23").Capturado Then

                    If .Item("23").Cap1 <> 0 Then
                        ' Example: Cap1=50 with DVIG=12 and DPEND=3 gives 50*15=750. Both day
                        ' concepts must already hold this worker's totals when this runs.
                        .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                    ElseIf .Item("23").Cap2 <> 0 Then
                        .Item("23").Total = .Item("23").Cap2
                    ElseIf .Item("23").Cap3 <> 0 Then
                        .Item("23").Total = .Item("23").Cap3
                    Else
                        ' Unlike the fixed-amount methods, a captured concept with all captures
                        ' zero is reset to zero instead of keeping its previous Total.
                        .Item("23").Total = 0
                    End If

                End If
                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero selection as p_22_PREMIOxPRODUCTIVIDAD_, applied to concept 24 and added
    ''' wholly to PGR1.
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

                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero selection applied to concept 24A; an all-zero capture keeps the entry
    ''' Total.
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

                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("24A").Total

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero selection applied to concept 27, fully taxed.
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

                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero selection applied to concept 29, fully taxed.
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

                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Being Overridable, this calculation can be replaced in a derived class. mANUALES is a second
    ''' concept collection whose EX30 AcumuladoAnual holds the exemption already used this year, so
    ''' the cap applies across all payments rather than per call.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mEXENTO As Double

            With mCONCEPTOS
                ' A captured concept takes Cap1 as days times SueldoDiario, otherwise Cap2 as a
                ' fixed amount, otherwise zero.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' Without capture Cap1 is still read as days of salary, so an uncaptured
                    ' concept with Cap1=0 ends with Total 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'Calculando Exento deduciendo acumulado anual
                mEXENTO = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The remaining exemption is the cap minus what EX30 has already accumulated this
                ' year. When the accumulation matches the cap, nothing remains exempt.
                If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mEXENTO = 0
                Else
                    mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' Clamps to zero so an accumulation above the cap never produces a negative
                ' exemption.
                mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)

                ' Example: a cap of 30*100=3000 with 1000 already accumulated leaves 2000. A Total
                ' of 5000 gives Exento 2000 and Gravado 3000, and adds 3000 to PGR2. A Total of
                ' 1500 is wholly exempt and adds 0.
                If .Item("30").Total > mEXENTO Then
                    ' EX30 in the current collection receives this payment's exempt part, separate
                    ' from the yearly figure read from mANUALES.
                    mCONCEPTOS.Item("EX30").Total = mEXENTO
                    mCONCEPTOS.Item("PGR2").Total += .Item("30").Total - mCONCEPTOS.Item("EX30").Total
                    .Item("30").Exento = mEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Within the remaining cap the whole Total is exempt, so the PGR2 increment on
                    ' the next line is zero.
                    mCONCEPTOS.Item("EX30").Total = .Item("30").Total
                    mCONCEPTOS.Item("PGR2").Total += .Item("30").Total - mCONCEPTOS.Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the fixed-amount selection of p_22_PREMIOxPRODUCTIVIDAD_, then applies an exemption cap
    ''' of 15 times UMA_Diario or SalarioMinimoDf, chosen by Exento_UMA. Unlike p_30_AGUINALDO_,
    ''' nothing already accumulated is subtracted, so the full cap applies on every call. Nothing is
    ''' added to PGR1.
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

                Dim mEXENTO As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: with a cap of 15*100=1500 and a Total of 4000, EX31 and Exento get
                ' 1500, and Gravado and the PGR2 increment get 2500. A Total of 1000 is wholly
                ' exempt.
                If .Item("31").Total > mEXENTO Then
                    mCONCEPTOS.Item("EX31").Total = mEXENTO
                    mCONCEPTOS.Item("PGR2").Total += .Item("31").Total - mCONCEPTOS.Item("EX31").Total
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    mCONCEPTOS.Item("EX31").Total = .Item("31").Total
                    mCONCEPTOS.Item("PGR2").Total += .Item("31").Total - mCONCEPTOS.Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fixed-amount selection as in p_22_PREMIOxPRODUCTIVIDAD_. Although the concept is
    ''' profit-sharing related, it is fully taxed and goes to PGR1 rather than PGR2.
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

                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fixed-amount selection for concept 31B, fully taxed into PGR1 with no exemption.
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

                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("31B").Total

                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1 directly, even when it is zero. An uncaptured one keeps its
    ''' entry Total, which is still added to PGR1.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If
                'percepciones

                mCONCEPTOS.Item("PGR1").Total += .Item("31C").Total

                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, only Total is set from Cap1. No accumulator is touched here, and Exento and
    ''' Gravado keep their previous values.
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
    ''' Computes the punctuality premium. A captured concept takes the first nonzero Cap value.
    ''' Otherwise any absence row for the worker within the period's cut dates cancels the premium.
    ''' With no absence, the amount comes from the gPARAMS02 settings chosen by worker type, and
    ''' then by position.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO2 As CLS_PERIODO = mPERIODO

                Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("40")

                ' Builds a DataTable.Select filter for rows with this worker's key in cve146 and
                ' fha194 between the cut dates, formatted as dd/MM/yyyy text. It also requires
                ' tipo to be F or S.
                Dim mFILTRO As String = "(cve146='" & mTRABAJADOR2.Clave.Trim &
                           "') and (fha194>='" & Format(mPERIODO2.FechaCorteInicial, "dd/MM/yyyy") &
                           "' and fha194<='" & Format(mPERIODO2.FechaCorteFinal, "dd/MM/yyyy") &
                           "') and (tipo='F' or tipo='S')"

                Dim mRES As DataRow()
                Dim mREGS As Double

                mRES = gdtFALTAS.Select(mFILTRO)
                ' Only the count of matching rows is used, and only when the concept is not
                ' captured.
                mREGS = mRES.Length

                If .Item("40").Capturado Then
                    If .Item("40").Cap1 <> 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    End If
                Else
                    ' A single matching absence row is enough to zero the premium for the whole
                    ' period.
                    If mREGS >= 1 Then
                        .Item("40").Total = 0
                    Else
                        Dim mV83 As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Types SA and SB use the Sc/Sp parameters and all other types use Cc/Cp.
                        ' A fixed amount takes precedence over a rate applied to the sum of the
                        ' 01, 02P, 05 and 20 totals; for example, a base of 4000 with a rate of
                        ' 0.05 gives 200. If both parameters are zero, Total keeps its entry
                        ' value.
                        If (mTRABAJADOR2.TipoTrabajador.Trim = "SA") Or (mTRABAJADOR2.TipoTrabajador.Trim = "SB") Then
                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadSc
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadCc
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                            End If

                            ' For non-SA/SB workers whose ClavePuesto starts with 01, the
                            ' parameter result is replaced by a rate on the same base. The rate is
                            ' 0.1 for the two listed worker keys and 0.08 for all others; for
                            ' example, a base of 4000 gives 400 or 320.
                            If Mid(mTRABAJADOR2.ClavePuesto.Trim, 1, 2) = "01" Then
                                Select Case Trim(mTRABAJADOR2.Clave)
                                    Case "3933", "4109"
                                        .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * 0.1
                                    Case Else
                                        .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * 0.08
                                End Select
                            End If
                        End If

                        ' Prorates by days: Total is divided by the period's Dias and multiplied
                        ' by the DVIG+DVAC+DPXP totals. For example, 300 over 15 days with 12+2+0
                        ' days gives 280. The test checks whether either fixed parameter is set,
                        ' not which branch produced Total, so a rate-based or position-based
                        ' result is also prorated whenever Sc or Cc is nonzero.
                        If (gPARAMS02.PremioPuntualidadSc <> 0) Or (gPARAMS02.PremioPuntualidadCc <> 0) Then
                            .Item("40").Total = (.Item("40").Total / mPERIODO2.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        End If

                    End If
                End If

                'percepciones
                mCONCEPTOS.Item("PGR1").Total += .Item("40").Total
                ' Besides PGR1, this premium is also accumulated into PERC, which the methods
                ' above do not update.
                mCONCEPTOS.Item("PERC").Total += .Item("40").Total
                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_40_PREMIO_PUNTUALIDAD_ step for step, using the PremioAsistencia parameters and
    ''' concept 41. The same absence filter, 01-position override and day proration apply, and the
    ''' result also goes to both PGR1 and PERC, so a rule change to one premium generally needs the
    ''' same change in the other.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO2 As CLS_PERIODO = mPERIODO

                Dim mFILTRO As String = "(cve146='" & mTRABAJADOR2.Clave.Trim &
                           "') and (fha194>='" & Format(mPERIODO2.FechaCorteInicial, "dd/MM/yyyy") &
                           "' and fha194<='" & Format(mPERIODO2.FechaCorteFinal, "dd/MM/yyyy") &
                           "') and (tipo='F' or tipo='S')"

                Dim mRES As DataRow()
                Dim mREGS As Double

                mRES = gdtFALTAS.Select(mFILTRO)
                mREGS = mRES.Length

                If .Item("41").Capturado Then
                    If .Item("41").Cap1 <> 0 Then
                        .Item("41").Total = .Item("41").Cap1
                    ElseIf .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                    ElseIf .Item("41").Cap3 <> 0 Then
                        .Item("41").Total = .Item("41").Cap3
                    End If
                Else
                    ' Any F or S absence row in the cut range cancels the attendance premium
                    ' entirely, regardless of how many days it covers.
                    If mREGS >= 1 Then
                        .Item("41").Total = 0
                    Else
                        Dim mV83 As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If (mTRABAJADOR2.TipoTrabajador.Trim = "SA") Or (mTRABAJADOR2.TipoTrabajador.Trim = "SB") Then
                            If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                            End If

                            If Mid(mTRABAJADOR2.ClavePuesto.Trim, 1, 2) = "01" Then
                                Select Case Trim(mTRABAJADOR2.Clave)
                                    Case "3933", "4109"
                                        .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * 0.1
                                    Case Else
                                        .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * 0.08
                                End Select
                            End If
                        End If

                        ' Proration by DVIG+DVAC+DPXP over Dias applies whenever either fixed
                        ' attendance parameter is nonzero, exactly as for the punctuality premium.
                        If (gPARAMS02.PremioAsistenciaSc <> 0) Or (gPARAMS02.PremioAsistenciaCc <> 0) Then
                            .Item("41").Total = (.Item("41").Total / mPERIODO2.Dias) * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        End If

                    End If
                End If

                'percepciones
                mCONCEPTOS.Item("PGR1").Total += .Item("41").Total
                ' Counted in PERC as well as PGR1, like the punctuality premium.
                mCONCEPTOS.Item("PERC").Total += .Item("41").Total
                .Item("41").Exento = 0
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

End Class
