' Computes the "Percepciones" payroll concepts for one worker by rewriting entries of the shared
' concept collection, each keyed by a code such as "27B", "30" or "40". Each method either takes a
' captured value (Capturado, Cap1 to Cap3) or derives an amount from the worker, the period and
' the global parameters in gPARAMS02. It then sets Total, Exento and Gravado so that Gravado
' equals Total minus Exento. Many methods also add the Total, or only its taxable part, into the
' running accumulators "PGR1" or "PGR2" with +=, so running a method twice in one calculation
' counts it twice. Any exception is caught per method and shown in a message box, leaving whatever
' was already written in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_ENUMS


Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

#Region "Percepciones"

#Region "FNACPRO"


    ''' <summary>
    ''' When the concept is captured, Cap1 becomes the Total; otherwise the Total already stored in
    ''' the collection is kept. The whole amount is treated as taxable: it is added to PGR1, Exento
    ''' is set to 0 and Gravado equals Total.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is reset to 0 first, so an uncaptured concept contributes nothing. A captured one
    ''' takes Cap1 in full, and all of it is taxable. Example: Cap1 = 500 gives Total 500, Exento 0,
    ''' Gravado 500, and PGR1 grows by 500.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same reset-then-capture pattern as p_27D_AYUDA_TRANSPORTE_: Total is 0 unless
    ''' captured, and it is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern for concept "28": the captured Cap1, or 0 when not captured, is added
    ''' to PGR1 with no exempt part.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern for concept "29". p_29_OTRAS_PERCEPCIONES_ writes the same concept and
    ''' also adds it to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern for concept "29B": the Total is zeroed, then replaced by Cap1 when
    ''' captured, and it is fully taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 becomes the Total, and Capturado is not checked.
    ''' When all three are zero, the Total already in the collection is kept and added to PGR1.
    ''' Example: Cap1 = 0 and Cap2 = 250 give Total 250.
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
    ''' Year-end bonus whose exempt part is limited by what was already exempted this year, read
    ''' from mANUALES. When captured, Cap1 is a number of days times SueldoDiario, Cap2 is a fixed
    ''' amount, and both zero give 0. When not captured, Cap1 is always used as days.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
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

                ' The annual exemption limit is 30 days of either UMA_Diario or SalarioMinimoDf,
                ' depending on the concept's Exento_UMA flag. Example: UMA 100 gives 3000.
                Dim mExento As Double = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))

                ' The values are compared as strings, so a limit that is already exactly used up
                ' becomes 0. Otherwise the accumulated annual exempt amount is subtracted.
                ' Example: limit 3000 with 1200 already exempt leaves 1800.
                If CStr(mExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mExento = 0
                Else
                    mExento -= mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' Clamps the remaining limit at zero, so an annual accumulation above the limit
                ' leaves nothing exempt instead of a negative exemption.
                mExento = IIf(mExento <= 0, 0, mExento)

                ' Example: Total 2500 against a remaining 1800 gives Exento 1800 and Gravado 700.
                ' EX30 receives 1800, and the 700 is added to PGR2.
                If .Item("30").Total > mExento Then
                    .Item("EX30").Total = mExento
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' The whole bonus fits inside the remaining limit, so it is fully exempt, EX30
                    ' equals the Total, and PGR2 receives 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Per-payroll bonus variant. It does not read mANUALES, so its 30-day exempt limit is not
    ''' reduced by earlier exempt amounts. Unlike p_30_AGUINALDO_, it adds nothing to PGR2. Captured
    ''' values are taken as an amount. Uncaptured ones are derived from the seniority table and the
    ''' days paid in the period.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The exemption limit is 30 times the daily UMA or minimum wage, chosen by
                ' Exento_UMA, and it is applied to this single payment.
                Dim mexento As Double = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' The number of days in the month of the period's start date; it is used below
                ' only to detect 31-day months.
                Dim diasmes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' A captured Cap1 is the bonus amount itself. It is split into exempt and taxable
                ' parts against the 30-day limit, and EX30 mirrors the exempt part.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    If CDbl(mexento) > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = CDbl(mexento)
                        .Item("30").Gravado = .Item("30").Total - CDbl(mexento)
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else 'Pero no esta capturado
                    Dim mdias As Integer = 0
                    ' Adds one extra paid day only when all of these hold: the month has 31 days,
                    ' the period category starts with "Q", the period closes the month, the worker
                    ' type starts with "C", and PagoConfianza is enabled.
                    If diasmes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid((mTRABAJADOR.TipoTrabajador.Trim), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        mdias = 1
                    End If
                    ' Completed years plus one. Hired in December with a period ending the next
                    ' January gives 0 + 1 = 1.
                    Dim mdiferencia As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' en el fondo lo que se esta haciendo aqui es buscar los dias en la tabla de antiguedad
                    Dim Encontrado = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mdiferencia & "'")
                    ' The filter doubles any single quote in the worker type so that it cannot
                    ' break the DataTable expression. Seniority is compared as text.
                    Dim AguinaldoDias As Double
                    If Encontrado.Length > 0 Then
                        ' The bonus days per year from the matching row are divided by 365 to give
                        ' a factor per day worked. Example: 15 days gives about 0.0411.
                        AguinaldoDias = CInt(Encontrado(0)("dias_aguinaldo")) / 365
                    Else
                        ' With no matching type and seniority row, the factor is 0, so the whole
                        ' derived bonus and its exempt part become 0.
                        AguinaldoDias = 0
                    End If
                    ' Stores the factor back into Cap1, replacing any captured value, so later
                    ' readers of Cap1 see the daily factor rather than a number of days.
                    .Item("30").Cap1 = AguinaldoDias

                    ' Example: factor 15/365, DNOM 15, DPEND 0, one extra day and SueldoDiario 400
                    ' give 15 × 16 × 400 / 365, which is about 263.01.
                    .Item("30").Total = AguinaldoDias * (.Item("DNOM").Total + .Item("DPEND").Total + mdias) * mTRABAJADOR.SueldoDiario

                    ' A Total below the limit is fully exempt. Otherwise exactly the limit is
                    ' exempt and the rest is taxable. EX30 records the exempt part.
                    If CDbl(mexento) > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = CDbl(mexento)
                        .Item("30").Gravado = .Item("30").Total - CDbl(mexento)
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment. When captured, the first non-zero of Cap1 to Cap3 becomes the Total,
    ''' or 0 if all are zero. When not captured, the existing Total is used unchanged.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


                ' The exempt limit is 15 days of UMA or minimum wage for each payment, and it is
                ' not reduced by annual accumulations. Example: UMA 100 gives 1500, so a Total of
                ' 4000 leaves 1500 exempt and adds 2500 to PGR2.
                Dim mExento As Double = CDbl(IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

                If .Item("31").Total > mExento Then
                    .Item("EX31").Total = mExento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mExento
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


    ''' <summary>
    ''' Same as p_27B_AYUDA_GASOLINA_: Cap1 is used when captured, otherwise the stored Total is
    ''' kept, and the amount is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is taken, then Cap2, and otherwise 0. When not captured, the stored
    ''' Total is kept. The amount is fully taxable and goes to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Ayudas"
    ''' <summary>
    ''' Punctuality bonus. A captured value is taken as is. Otherwise the amount comes from
    ''' parameters by worker category and is capped at the daily base times the DNOM days. It is
    ''' fully taxable but is not added to PGR1 here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mUMA As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mUMAminimo As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSUELDO As Double = .Item("DNOM").Total
                ' Both base variables hold the same daily value, so the cap is the daily base
                ' times the DNOM days. Example: base 100 and 15 days give a cap of 1500.
                Dim mPDecuerdo As Double = mUMAminimo * mSUELDO
                With .Item("40")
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
                        ' For category "C", a positive Cp rate is applied per day of base over
                        ' DVIG minus DAUS days. Otherwise a positive Cc is paid as a flat amount.
                        ' If neither is positive, Total keeps its previous value.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCp * mUMA * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            ' For other categories, a positive Sp rate is applied per day of base.
                            ' Otherwise Sc is a 15-day amount spread over the days worked.
                            ' Example: Sc 300, DVIG 15 and DAUS 2 give 300 / 15 × 13 = 260.
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSp * mUMA * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' The cap applies only to derived amounts; captured values skip it.
                        If .Total >= mPDecuerdo Then
                            .Total = mPDecuerdo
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
    ''' Fixed punctuality amounts chosen by company, branch and position code prefix, taken as they
    ''' stand. A captured Cap1 overrides all of them, and the result is fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado = True Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absence days net of DIAST, clamped at 0. Only a positive value cancels
                        ' the company "001" amounts below.
                        Dim mDiasAus As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        mDiasAus = IIf(mDiasAus < 0, 0, mDiasAus)
                        '--------------------------------------------
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If

                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 2) = "32") Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        ' Any net absence cancels the amount for the same three position prefixes
                        ' of company "001", whichever of them set it.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") And mDiasAus > 0 Then
                            mCONCEPTOS.Item("40B").Total = 0
                        End If

                        ' This rule is checked after the absence rule, so absences do not cancel
                        ' it.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If

                    End If
                End With
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus built like p_40_PremioPuntualidad and capped the same way. For non-"C"
    ''' categories, the 15-day Sc amount is tried before the Sp daily rate, which is the reverse of
    ''' the punctuality order. The result is fully taxable and is not added to PGR1 here.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mUMA As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mUMAminimo As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mSUELDO As Double = .Item("DNOM").Total
                Dim mPDecuerdo As Double = mUMAminimo * mSUELDO
                With .Item("41")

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
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCp * mUMA * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSp * mUMA * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If
                        ' Example: base 100 and DNOM 15 cap a derived bonus of 1800 to 1500.
                        ' Captured values are not capped.
                        If .Total >= mPDecuerdo Then
                            .Total = mPDecuerdo
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
