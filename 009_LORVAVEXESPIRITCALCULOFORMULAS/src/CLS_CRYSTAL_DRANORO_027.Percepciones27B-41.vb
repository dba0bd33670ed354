' Computes one payroll earning per method, each keyed by a concept code in the shared concept
' collection passed as mCONCEPTOS. Every method fills Total for its key either from captured
' amounts (Capturado with Cap1, Cap2, Cap3) or from the worker, the period and the global
' parameters in gPARAMS02, then splits Total into Exento and Gravado. Most methods also add into
' the running accumulators PGR1 or PGR2 with +=, so each should run once per worker and period,
' after those accumulators are reset. Methods that read day counts (DNOM, DPEND, DVIG, DAUS,
' DIAST) need those concepts totalled first. The limit-based methods also write companion concepts
' EX30 and EX31.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.PROCESOS
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS_02
Imports LORVAVEX.ESPIRIT.FORMULAS

Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Only a captured concept replaces Total with Cap1; unlike most of its siblings Total is not
    ''' zeroed first, so an uncaptured 27B keeps whatever Total it already holds and that amount is
    ''' still added to PGR1.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------
        '27B_AYUDA_GASOLINA_

        Dim ConceptoTmp As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' Accumulates into PGR1 before the split is computed; the whole amount is taxable
                ' because Exento is forced to zero.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch Ex As Exception : MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes Total first, so an uncaptured concept contributes 0 to PGR1 instead of a leftover
    ''' value; a captured one takes Cap1 as is.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------
        '27D_AYUDA_TRANSPORTE_

        Dim ConceptoTmp As CLS_CONCEPTO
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
        Catch Ex As Exception : MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 27D: reset, take Cap1 when captured, add to PGR1 and mark everything as
    ''' taxable.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------
        '27E_UTILES_ESCOLARES_

        Dim ConceptoTmp As CLS_CONCEPTO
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
        Catch Ex As Exception : MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture, accumulate and fully taxable pattern, applied to concept 28.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ConceptoTmp As CLS_CONCEPTO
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
        Catch Ex As Exception : MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 29 with the reset and capture pattern and adds it to PGR1.
    ''' </summary>
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------
        '29_BONO

        Dim ConceptoTmp As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch Ex As Exception : MessageBox.Show("p_29_BONO_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture and fully taxable pattern for 29B, accumulated into PGR1.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------
        '29B_BONO_PRODUCTIVIDAD_

        Dim ConceptoTmp As CLS_CONCEPTO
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
        Catch Ex As Exception : MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & Ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Also writes concept 29, but without checking Capturado or zeroing Total.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------
        '29_OTRAS_PERCEPCIONES_

        Dim ConceptoTmp As CLS_CONCEPTO
        Try
            With mCONCEPTOS

                ' The first nonzero of Cap1, Cap2, Cap3 wins; e.g. Cap1 = 0, Cap2 = 250 gives
                ' Total 250 even if Cap3 is set. When all three are zero Total keeps its previous
                ' value.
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
        Catch Ex As Exception : MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & Ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES EXENTAS"

    ''' <summary>
    ''' Computes the annual bonus and limits its exempt part to what is left of a yearly ceiling,
    ''' using the yearly running total of EX30 from mANUALES.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vExento As Double
        Try
            With mCONCEPTOS

                ' Captured: a nonzero Cap1 is a number of days multiplied by the daily salary,
                ' otherwise Cap2 is taken as a direct amount. Not captured: Cap1 is still read as
                ' days, so a zero Cap1 yields a zero bonus.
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

                ' The yearly ceiling is thirty daily units of either the UMA or the minimum wage,
                ' chosen by the concept's Exento_UMA flag.
                vExento = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' When the ceiling and the amount already exempted this year print as the same
                ' text, the remainder is set to exactly zero rather than to a floating-point
                ' residue from subtraction.
                If CStr(vExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    vExento = 0
                Else
                    vExento = vExento - (mANUALES.Item("EX30").AcumuladoAnual)
                End If
                ' An accumulated amount above the ceiling would give a negative remainder;
                ' clamping keeps the exempt part at zero in that case.
                vExento = IIf(vExento <= 0, 0, vExento)

                ' Example: UMA_Diario 100 gives a ceiling of 3000; with 1000 already exempted,
                ' 2000 remains. A Total of 5000 sets EX30 and Exento to 2000 and adds 3000 to PGR2
                ' and Gravado.
                If .Item("30").Total > vExento Then
                    .Item("EX30").Total = vExento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total

                    .Item("30").Exento = vExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Total fits under the remaining ceiling, so everything is exempt and PGR2
                    ' gains zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            ' Errors are only reported on screen and swallowed, so any fields already written
            ' before the failure stay as they are and the payroll run continues.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    '  parche 29 mayo 2023,  04 agosto 2023
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim vExento, vDiasDelAno, vParteProporcional As Double
        Dim vInt, vDiasDelMes, vAntiguedadAnos As Integer
        Dim vRows() As DataRow

        ' Period-level bonus variant: the exempt cap is a flat thirty daily units per call, with
        ' no reference to the yearly accumulated EX30. It also does not add to PGR2.
        Try
            With mCONCEPTOS

                vExento = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                ' Number of days in the month of the period's start date, used only to decide the
                ' extra day below.
                vDiasDelMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Captured: Cap1 is the bonus amount itself, split against the cap. An amount
                ' equal to the cap falls to the Else branch and still yields Gravado 0.
                If .Item("30").Capturado Then

                    .Item("30").Total = .Item("30").Cap1
                    If vExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = vExento
                        .Item("30").Gravado = .Item("30").Total - vExento
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                Else

                    vInt = 0
                    ' Adds one extra day only when all of these hold: the month has 31 days, the
                    ' period category starts with Q, the period closes the month, the worker type
                    ' starts with C, and the PagoConfianza parameter is set.
                    If vDiasDelMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        vInt = 1
                    End If

                    ' The completed years plus one: someone hired in December with a period
                    ' ending the following January gets seniority 0 + 1 = 1.
                    vAntiguedadAnos = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Looks up the bonus days for the worker's type and seniority year. Single
                    ' quotes in the type are doubled so the DataTable.Select filter string stays
                    ' well formed.
                    vRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vAntiguedadAnos & "'")
                    ' With no matching row vParteProporcional stays 0, so the computed bonus is 0.
                    If vRows.Length > 0 Then
                        vParteProporcional = CInt(vRows(0).Item("dias_aguinaldo")) / 365
                    End If

                    ' Cap1 is overwritten with the daily proportion, so after this call it holds a
                    ' ratio rather than a captured amount.
                    .Item("30").Cap1 = vParteProporcional
                    ' Example: 15 bonus days gives 15/365 ≈ 0.04110; with DNOM 15, DPEND 0 and the
                    ' extra day, 16 days × 0.04110 × daily salary 500 ≈ 328.77.
                    .Item("30").Total = vParteProporcional * ((.Item("DNOM").Total + .Item("DPEND").Total) + vInt) * mTRABAJADOR.SueldoDiario
                    ' With UMA_Diario 100 the cap is 3000, so the 328.77 above is entirely exempt.
                    If vExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = vExento
                        .Item("30").Gravado = .Item("30").Total - vExento
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With
        Catch ex As Exception : MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Profit-sharing payment: the exempt part is capped at fifteen daily units of UMA or minimum
    ''' wage per call, with no yearly accumulation.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------
        '31 PTU
        Dim vExento As Double
        Try
            With mCONCEPTOS

                ' Captured: the first nonzero of Cap1, Cap2, Cap3, or 0. Not captured: Total is
                ' left as already set.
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

                vExento = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: UMA_Diario 100 gives a limit of 1500; a Total of 4000 puts 1500 in EX31
                ' and Exento and adds 2500 to PGR2 and Gravado.
                If .Item("31").Total > vExento Then
                    .Item("EX31").Total = vExento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total

                    .Item("31").Exento = vExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception : MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Like 27B, Total is not reset, so an uncaptured 31A keeps its prior Total; the full amount
    ''' goes to PGR1 as taxable.
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------
        '31A GRATIFICACION_ESPECIAL_

        Dim ConceptoTmp As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch Ex As Exception : MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & Ex.Message)
        End Try
    End Function
#End Region

#Region "PERCEPCIONES ADICIONALES"

    ''' <summary>
    ''' Captured: Cap1 if nonzero, else Cap2, else 0. Uncaptured leaves Total untouched.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------------------------------------------------
        '32B_GRATIF_RETIRO_

        Dim ConceptoTmp As CLS_CONCEPTO
        Try
            With mCONCEPTOS

                If .Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If

                ' This concept feeds PGR2 rather than PGR1, with nothing exempt.
                .Item("PGR2").Total += .Item("32B").Total
                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento
            End With

        Catch Ex As Exception : MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & Ex.Message)
        End Try
    End Function
#End Region

#Region "FOMENTO"

    ''' <summary>
    ''' Punctuality bonus: either a captured amount or a per-day rate from gPARAMS02 for the
    ''' worker's factor category, capped at one daily unit per payroll day. Neither PGR1 nor PGR2 is
    ''' updated here.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '--------------------------------------------------------------------------------------------------------------
        ' PREMIO PUNTUALIDAD
        Dim vUMA As Double
        Dim vSalarioMinimo As Double
        Dim vDiasLaborados As Double
        Dim vBaseCalculo As Double
        Dim vConceptoBase As Double
        Dim ConceptoTmp As CLS_CONCEPTO

        Try

            ' vUMA and vSalarioMinimo receive the same value; AplicaUma = "SI" selects the UMA,
            ' anything else the minimum wage.
            vUMA = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vSalarioMinimo = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vDiasLaborados = (mCONCEPTOS.Item("DNOM").Total)
            ' Cap for the computed bonus: e.g. UMA 100 × DNOM 15 = 1500.
            vConceptoBase = vUMA * vDiasLaborados

            With mCONCEPTOS
                ConceptoTmp = mCONCEPTOS.Item("40")
                ' Captured amounts take the first nonzero Cap and skip the cap check below.
                If ConceptoTmp.Capturado Then
                    If ConceptoTmp.Cap1 <> 0 Then
                        ConceptoTmp.Total = ConceptoTmp.Cap1
                    ElseIf ConceptoTmp.Cap2 <> 0 Then
                        ConceptoTmp.Total = ConceptoTmp.Cap2
                    ElseIf ConceptoTmp.Cap3 <> 0 Then
                        ConceptoTmp.Total = ConceptoTmp.Cap3
                    Else
                        ConceptoTmp.Total = 0
                    End If
                Else
                    ' Category C prefers the rate Cp (a multiple of the daily unit per day
                    ' attended, DVIG − DAUS) and falls back to the flat amount Cc. When both are
                    ' zero Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ConceptoTmp.Total = (vUMA * gPARAMS02.PremioPuntualidadCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        Else
                            If gPARAMS02.PremioPuntualidadCc > 0 Then
                                ConceptoTmp.Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            ConceptoTmp.Total = (vUMA * gPARAMS02.PremioPuntualidadSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        Else
                            If gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' Other categories try Sp first, then Sc, which is treated as a
                                ' fifteen-day amount and prorated; e.g. Sc 150 with DVIG 15 and
                                ' DAUS 2 gives 10 × 13 = 130.
                                ConceptoTmp.Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                    End If

                    ' Example: rate Cp 0.1 with UMA 100 and 13 days gives 130, under the 1500 cap,
                    ' so it stays 130.
                    If ConceptoTmp.Total >= vConceptoBase Then
                        ConceptoTmp.Total = vConceptoBase
                    End If


                End If

                ' The whole bonus is taxable.
                ConceptoTmp.Exento = 0
                ConceptoTmp.Gravado = ConceptoTmp.Total - ConceptoTmp.Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Second punctuality bonus, set by company and position-code prefix rather than by rate, then
    ''' added to PGR1 as fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '-------------------------------------------------------------------------------------------------------------
        '40B_PREMIO_PUNTUALIDAD_A_

        Dim ConceptoTmp As CLS_CONCEPTO
        Dim vNumero As Double
        Try

            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences beyond DIAST, floored at zero; any positive excess cancels the
                    ' fixed amounts for company 001 below.
                    vNumero = (.Item("DAUS").Total) - .Item("DIAST").Total
                    vNumero = IIf(vNumero < 0, 0, vNumero)
                    ' These checks run in sequence and a later match overwrites an earlier one. A
                    ' position matching no rule leaves Total unchanged rather than zeroed.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' For the same company 001 positions, a positive absence excess resets the
                    ' bonus to zero.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                        If vNumero > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If


                    ' Checked independently of the absence rule, so this amount is paid regardless
                    ' of vNumero.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If


                End If
                ' Adds through the shared concept object, so PGR1 in the collection is updated
                ' directly.
                ConceptoTmp = .Item("PGR1")
                ConceptoTmp.Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch Ex As Exception : MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus, built like the punctuality bonus with the PremioAsistencia parameters. It
    ''' is capped the same way and updates neither accumulator.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '--------------------------------------------------------------------------------------------------------------
        ' PREMIO ASISTENCIA
        Dim vUMA As Double
        Dim vSalarioMinimo As Double
        Dim vDiasLaborados As Double
        Dim vBaseCalculo As Double
        Dim vConceptoBase As Double
        Dim ConceptoTmp As CLS_CONCEPTO

        Try

            vUMA = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vSalarioMinimo = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            vDiasLaborados = (mCONCEPTOS.Item("DNOM").Total)
            vConceptoBase = vUMA * vDiasLaborados

            With mCONCEPTOS
                ConceptoTmp = mCONCEPTOS.Item("41")
                If ConceptoTmp.Capturado Then
                    If ConceptoTmp.Cap1 <> 0 Then
                        ConceptoTmp.Total = ConceptoTmp.Cap1
                    ElseIf ConceptoTmp.Cap2 <> 0 Then
                        ConceptoTmp.Total = ConceptoTmp.Cap2
                    ElseIf ConceptoTmp.Cap3 <> 0 Then
                        ConceptoTmp.Total = ConceptoTmp.Cap3
                    Else
                        ConceptoTmp.Total = 0
                    End If
                Else
                    ' Category C: per-day rate Cp first, flat Cc as the fallback; with both zero
                    ' Total stays as it was.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            ConceptoTmp.Total = (vUMA * gPARAMS02.PremioAsistenciaCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        Else
                            If gPARAMS02.PremioAsistenciaCc > 0 Then
                                ConceptoTmp.Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        End If
                    Else
                        ' Unlike the punctuality bonus, other categories try the fifteen-day
                        ' amount Sc before the per-day rate Sp.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            ConceptoTmp.Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        Else
                            If gPARAMS02.PremioAsistenciaSp > 0 Then
                                ConceptoTmp.Total = (vUMA * gPARAMS02.PremioAsistenciaSp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                    End If

                    ' Only computed amounts are capped at vUMA × DNOM; captured amounts pass
                    ' unchanged.
                    If ConceptoTmp.Total >= vConceptoBase Then
                        ConceptoTmp.Total = vConceptoBase
                    End If
                End If

                ' No exempt part, so Gravado equals Total.
                ConceptoTmp.Exento = 0
                ConceptoTmp.Gravado = ConceptoTmp.Total - ConceptoTmp.Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

#End Region


End Class
