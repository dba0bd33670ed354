' Computes a worker's perception concepts for one payroll period. Each function reads the
' concept's captured inputs (Capturado, Cap1 to Cap3) from mCONCEPTOS and sets its Total, Exento
' and Gravado. Most functions also add the taxable part to the running sums PGR1 or PGR2 with +=,
' so each should run once per period on a fresh collection. Day counts (DNOM, DPEND, DVIG, DAUS,
' DIAST) are read from the same collection and must already be computed. Caps and rates come from
' the global gPARAMS02, and the year-end bonus factor comes from dbTIPOSINTEGRACION.
#Region "IMPORTS"
Imports System.IO.File
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESPIRIT
Imports LORVAVEX.ESPIRIT
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Data.OleDb
Imports Class_XMLs
Imports ESPIRIT.GeneraArchivoTexto
Imports ESPIRIT.ConfigurationManager

#End Region

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
#Region "BASE"

    ''' <summary>
    ''' When 27B is not captured, Total keeps whatever value it had on entry and is still added to
    ''' PGR1. The amount is fully taxable. Any exception is shown in a message box and swallowed,
    ''' which can leave the concept partly updated.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("27B").Capturado Then
                    mCONCEPTOS("27B").Total = mCONCEPTOS("27B").Cap1
                End If
                With mCONCEPTOS("PGR1")
                    ' PGR1 is a running sum of fully taxable earnings, so calling this twice in a
                    ' period would count the amount twice.
                    .Total += mCONCEPTOS("27B").Total
                End With
                mCONCEPTOS("27B").Exento = 0
                mCONCEPTOS("27B").Gravado = mCONCEPTOS("27B").Total - mCONCEPTOS("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike p_27B_AYUDA_GASOLINA_, Total is reset to zero first, so an uncaptured concept
    ''' contributes nothing to PGR1.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mCONCEPTOS("27D").Total = 0
                If mCONCEPTOS("27D").Capturado Then
                    mCONCEPTOS("27D").Total = mCONCEPTOS("27D").Cap1
                End If
                With mCONCEPTOS("PGR1")
                    .Total += mCONCEPTOS("27D").Total
                End With
                mCONCEPTOS("27D").Exento = 0
                mCONCEPTOS("27D").Gravado = mCONCEPTOS("27D").Total - mCONCEPTOS("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same reset-then-capture pattern as p_27D_AYUDA_TRANSPORTE_ for concept 27E, with
    ''' Cap1 as the only input and no exempt part.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mCONCEPTOS("27E").Total = 0
                If mCONCEPTOS("27E").Capturado Then
                    mCONCEPTOS("27E").Total = mCONCEPTOS("27E").Cap1
                End If
                With mCONCEPTOS("PGR1")
                    .Total += mCONCEPTOS("27E").Total
                End With
                mCONCEPTOS("27E").Exento = 0
                mCONCEPTOS("27E").Gravado = mCONCEPTOS("27E").Total - mCONCEPTOS("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 28 follows the same pattern: zero, take Cap1 if captured, add it to PGR1, and mark
    ''' all of it as taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mCONCEPTOS("28").Total = 0
                If mCONCEPTOS("28").Capturado Then
                    mCONCEPTOS("28").Total = mCONCEPTOS("28").Cap1
                End If
                With mCONCEPTOS("PGR1")
                    .Total += mCONCEPTOS("28").Total
                End With
                mCONCEPTOS("28").Exento = 0
                mCONCEPTOS("28").Gravado = mCONCEPTOS("28").Total - mCONCEPTOS("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes concept 29, the same concept p_29_OTRAS_PERCEPCIONES_ fills, but only from Cap1 and
    ''' only when it is captured.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mCONCEPTOS("29").Total = 0
                If mCONCEPTOS("29").Capturado Then
                    mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap1
                End If
                With mCONCEPTOS("PGR1")
                    .Total += mCONCEPTOS("29").Total
                End With
                mCONCEPTOS("29").Exento = 0
                mCONCEPTOS("29").Gravado = mCONCEPTOS("29").Total - mCONCEPTOS("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 29B uses the reset-then-Cap1 pattern, and its full amount goes to PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mCONCEPTOS("29B").Total = 0
                If mCONCEPTOS("29B").Capturado Then
                    mCONCEPTOS("29B").Total = mCONCEPTOS("29B").Cap1
                End If
                With mCONCEPTOS("PGR1")
                    .Total += mCONCEPTOS("29B").Total
                End With
                mCONCEPTOS("29B").Exento = 0
                mCONCEPTOS("29B").Gravado = mCONCEPTOS("29B").Total - mCONCEPTOS("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3. For example, Cap1 = 0
    ''' and Cap2 = 250 gives Total 250. If all three are zero, Total is left unchanged rather than
    ''' cleared.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Captured: Cap1 counts days paid at SueldoDiario, and Cap2 is used as a direct amount only
    ''' when Cap1 is zero. Not captured: Cap1 times SueldoDiario is used even when Cap1 is zero.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'Monto exento 
            Dim cMONTO_EXENTO As Double = IIf(mCONCEPTOS("30").Exento_UMA = True, (gPARAMS02.UMA_Diario() * 30), (gPARAMS02.SalarioMinimoDf() * 30))
            ' The remaining exempt room is the cap of 30 days of UMA or minimum wage, minus what
            ' EX30 already accumulated this year. The values are compared as strings, so amounts
            ' that print the same count as equal and leave no room.
            If CStr(cMONTO_EXENTO) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                cMONTO_EXENTO = 0
            Else
                cMONTO_EXENTO = cMONTO_EXENTO - mANUALES("EX30").AcumuladoAnual
            End If
            ' Once the annual accumulation exceeds the cap, the remaining room is clamped to zero
            ' instead of going negative.
            cMONTO_EXENTO = IIf(cMONTO_EXENTO <= 0, 0, cMONTO_EXENTO)

            ' Worked example: room 1500 and Total 2000 give EX30 = 1500, PGR2 += 500, Exento 1500
            ' and Gravado 500. With Total 1000, everything is exempt and PGR2 gains 0.
            If mCONCEPTOS("30").Total > cMONTO_EXENTO Then
                mCONCEPTOS("EX30").Total = cMONTO_EXENTO
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = cMONTO_EXENTO
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Year-end bonus paid through payroll. The exempt cap here is a flat 30 days of UMA or
    ''' minimum wage, less what was already exempt this year in EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' The cap is reduced by the EX30 amount already exempt this year and
                        ' floored at zero. Unlike p_30_AGUINALDO_, this method never adds to PGR2.
                        Dim cMONTO_EXENTO As Double = CDbl(IIf(mCONCEPTOS("30").Exento_UMA = True, gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf())) * 30
                        cMONTO_EXENTO -= mANUALES("EX30").AcumuladoAnual
                        If cMONTO_EXENTO < 0 Then cMONTO_EXENTO = 0

                        ' The number of days in the month of the period's start date. It is used
                        ' only to decide whether the extra day below applies.
                        Dim cDIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        ' A captured amount is taken straight from Cap1 as money, not as days.
                        If .Item("30").Capturado Then
                            .Item("30").Total = .Item("30").Cap1
                            ' A Total equal to the room falls into the Else branch, giving Exento
                            ' = room and Gravado = 0, the same as full exemption.
                            If cMONTO_EXENTO > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = cMONTO_EXENTO
                                .Item("30").Gravado = .Item("30").Total - cMONTO_EXENTO
                            End If
                            .Item("EX30").Total = .Item("30").Exento
                        Else
                            Dim lIND As Integer = 0

                            ' Adds one extra day when the month has 31 days, the period category
                            ' starts with "Q", the period closes the month, the worker type starts
                            ' with "C" and gParams02.PagoConfianza is set. Every condition must
                            ' hold because And evaluates them all.
                            If cDIAS_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then lIND = 1

                            ' The year of service: completed years up to the period end, plus
                            ' one, so a worker hired late last year is looked up at 1.
                            Dim cANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            ' Finds the row for this worker type and service year. Single quotes
                            ' are doubled so the type key cannot break the Select filter
                            ' expression. antiguedad is compared as quoted text.
                            Dim lDiasAguin As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & cANTIGUEDAD & "'")
                            Dim cFACTOR_AGUIN As Double
                            ' When no row matches, the factor stays 0, so Total, Exento and
                            ' Gravado all become 0.
                            If lDiasAguin.Length > 0 Then
                                cFACTOR_AGUIN = (CInt(lDiasAguin(0)("dias_aguinaldo")) / 365)
                            End If

                            ' Cap1 is overwritten with the computed daily factor, so after this
                            ' call it holds a ratio rather than a captured amount.
                            .Item("30").Cap1 = cFACTOR_AGUIN
                            ' Worked example: 15 bonus days gives 15/365 ≈ 0.041096. With DNOM 15,
                            ' DPEND 0 and lIND 1, that is 16 days. At SueldoDiario 300: 0.041096 ×
                            ' 16 × 300 ≈ 197.26.
                            .Item("30").Total = cFACTOR_AGUIN * (.Item("DNOM").Total + .Item("DPEND").Total + lIND) * (mTRABAJADOR.SueldoDiario())


                            If cMONTO_EXENTO > .Item("30").Total Then
                                .Item("30").Exento = .Item("30").Total
                                .Item("30").Gravado = 0
                            Else
                                .Item("30").Exento = cMONTO_EXENTO
                                .Item("30").Gravado = .Item("30").Total - cMONTO_EXENTO
                            End If
                            ' EX30 receives this period's exempt amount, which
                            ' p_30_AGUINALDO_-style callers read back as part of the annual
                            ' accumulation.
                            .Item("EX30").Total = .Item("30").Exento

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)

        End Try
    End Function
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured concept picks the first non-zero of Cap1 to Cap3. Otherwise
                ' Total keeps its entry value and is still split below.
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

                'Monto exento 
                Dim cMONTO_EXENTO As Double = IIf(mCONCEPTOS("31").Exento_UMA = True, (gPARAMS02.UMA_Diario() * 15), (gPARAMS02.SalarioMinimoDf() * 15))
                ' Example: if UMA_Diario returned 100, the cap is 1500. A Total of 2000 gives EX31
                ' = 1500, PGR2 += 500 and Gravado 500, while a Total of 1200 is fully exempt.
                If .Item("31").Total > cMONTO_EXENTO Then
                    .Item("EX31").Total = cMONTO_EXENTO
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = cMONTO_EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When not captured, Total is not reset, so a value already present flows into
                ' PGR1 as fully taxable.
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
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured input prefers Cap1, then Cap2, and falls back to zero. An uncaptured
                ' concept keeps its existing Total.
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                ' This retirement payment goes to PGR2 rather than PGR1, and none of it is exempt.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region
#Region "ESPECIAL"
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The same UMA-or-minimum-wage base is read twice; the first value scales the per-day
            ' rates and, multiplied by the DNOM day count, sets the upper limit applied later.
            Dim cCAP1 As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf())
            Dim cCAP2 As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf())
            Dim cSALARIO_DIARIO As Double = mCONCEPTOS("DNOM").Total
            Dim cDIFERENCA As Double = cCAP1 * cSALARIO_DIARIO
            With mCONCEPTOS("40")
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
                    ' Category "C" uses the Cp rate per worked day (DVIG minus DAUS) and falls
                    ' back to the flat Cc amount. Other categories use Sp per day, then Sc spread
                    ' over 15 days. If no rate is positive, Total keeps its entry value.
                    Select Case mTRABAJADOR.CategoriaFactor.Trim()
                        Case "C"
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' Example: base 100, Cp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 ×
                                ' 13 = 130. The limit with DNOM 15 is 1500, so 130 stands.
                                .Total = cCAP1 * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            Else
                                If gPARAMS02.PremioPuntualidadCc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadCc
                                End If
                            End If
                        Case Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = cCAP1 * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            Else
                                If gPARAMS02.PremioPuntualidadSc > 0 Then
                                    .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                End If
                            End If
                    End Select
                    ' The limit applies only to computed amounts; captured amounts bypass it.
                    If .Total >= cDIFERENCA Then .Total = cDIFERENCA
                End If
                ' The whole premium is taxable. This method neither adds it to PGR1 nor reads
                ' mANUALES, mSALDOS or mTIEMPoEXTRA.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' A captured amount from Cap1 replaces all of the position rules below.
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1

                    Else
                        ' Absences beyond DIAST are counted as infractions, floored at zero. Any
                        ' positive count cancels the premium for the company "001" positions.
                        Dim Jets As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        Jets = IIf(Jets < 0, 0, Jets)

                        ' These checks run in order and each can overwrite the previous one. A
                        ' ClavePuesto starting with "32" gets 200, and prefixes "188" and "187"
                        ' get 300 and 200.
                        If .ClaveCompania.Trim() = "001" And Mid(.ClavePuesto.Trim(), 1, 3) = "188" Then mCONCEPTOS.Item("40B").Total = 300
                        If .ClaveCompania.Trim() = "001" And Mid(.ClavePuesto.Trim(), 1, 3) = "187" Then mCONCEPTOS.Item("40B").Total = 200
                        If .ClaveCompania.Trim() = "001" And Mid(.ClavePuesto.Trim(), 1, 2) = "32" Then mCONCEPTOS.Item("40B").Total = 200
                        If .ClaveCompania.Trim() = "001" And (Mid(.ClavePuesto.Trim(), 1, 3) = "188" Or Mid(.ClavePuesto.Trim(), 1, 2) = "32" Or Mid(.ClavePuesto.Trim(), 1, 3) = "187") Then
                            If Jets > 0 Then mCONCEPTOS.Item("40B").Total = 0
                        End If


                        ' The "005"/"012" rule is checked after the infraction test, so it sets
                        ' 100 even when Jets is positive. Workers matching no rule keep the Total
                        ' they had on entry.
                        If .ClaveCompania.Trim() = "005" And .ClaveSucursal.Trim() = "012" And Mid(.ClavePuesto.Trim(), 1, 3) = "188" Then mCONCEPTOS.Item("40B").Total = 100

                    End If

                    ' The result, whether captured or from a rule, is added in full to PGR1 as
                    ' taxable.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' This mirrors p_40_PremioPuntualidad, with the limit equal to the base times the DNOM
            ' total and applied only when not captured.
            Dim cCAP1 As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf())
            Dim cCAP2 As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf())
            Dim cSALARIO_DIARIO As Double = mCONCEPTOS("DNOM").Total
            Dim cDIFERENCA As Double = cCAP1 * cSALARIO_DIARIO
            With mCONCEPTOS("41")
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

                    ' For category "C", the per-day Cp rate takes priority over the flat Cc
                    ' amount.
                    Select Case mTRABAJADOR.CategoriaFactor.Trim()
                        Case "C"
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = cCAP1 * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            Else
                                If gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaCc
                                End If
                            End If
                        ' In the other categories the order is reversed from
                        ' p_40_PremioPuntualidad: the Sc amount spread over 15 days is checked
                        ' before the per-day Sp rate. For example, Sc 300 with 13 worked days
                        ' gives 20 × 13 = 260.
                        Case Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                            Else
                                If gPARAMS02.PremioAsistenciaSp > 0 Then
                                    .Total = cCAP1 * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                                End If
                            End If
                    End Select
                    If .Total >= cDIFERENCA Then .Total = cDIFERENCA
                End If
                ' As with punctuality, the whole amount is taxable and nothing is added to PGR1 or
                ' PGR2 here.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region
#End Region
End Class
