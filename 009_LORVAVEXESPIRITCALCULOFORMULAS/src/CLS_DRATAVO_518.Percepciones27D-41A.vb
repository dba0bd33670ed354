' Computes a run of payroll perception concepts for one worker and one period, each method reading
' its own entry in the concepts collection and writing back Total, Exento and Gravado. The amount
' is either captured (Cap1, or the first non-zero of Cap1 to Cap3) or derived from the worker's
' daily wage, day counters such as DNOM, DVIG and DAUS, and the UMA or minimum-wage rates in
' gPARAMS02. Several methods add their total, or only its taxed part, into the shared accumulators
' PGR1 or PGR2, which are only ever increased here, so each method should run once per calculation
' after those accumulators and the day counters are prepared. No method declares a return type or
' sets a result; all output lives in the collection, and any exception is shown in a message box
' and swallowed, keeping whatever was written before it.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CAT_PROC
Imports LORVAVEX.ESPIRIT.Modulo_Recursos_Humanos.CLS_TRABAJADOR
Imports LORVAVEX.ESPIRIT.MOD_SQL

Partial Public Class CLS_DRATAVO_518 : Implements I_FORMULARIO
    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured 27D contributes nothing; when captured, Cap1
    ''' becomes the total, which is added to PGR1 and left fully taxed because the exempt part is
    ''' fixed at zero.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("27D").Total = 0
                If .Item("27D").Capturado Then 'CONCEPTO CAPTURADO
                    .Item("27D").Total = .Item("27D").Cap1

                End If

                ' PGR1 is only increased here, never reset, so running this method twice in one
                ' calculation counts the amount twice.
                .Item("PGR1").Total += .Item("27D").Total

                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 27D applied to concept 27E: zeroed, set from Cap1 when captured, added to
    ''' PGR1, and fully taxed.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("27E").Total = 0
                If .Item("27E").Capturado Then 'CONCEPTO CAPTURADO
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

    ''' <summary>
    ''' Same pattern as 27D applied to concept 28, including the addition to PGR1.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("28").Total = 0
                If .Item("28").Capturado Then 'CONCEPTO CAPTURADO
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
    ''' Zeroes concept 29 and takes Cap1 when captured, marking it fully taxed; unlike its
    ''' neighbours it adds nothing to PGR1.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("29").Total = 0
                If .Item("29").Capturado Then 'CONCEPTO CAPTURADO
                    .Item("29").Total = .Item("29").Cap1

                End If


                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 27D applied to concept 29B, including the addition to PGR1.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                .Item("29B").Total = 0
                If .Item("29B").Capturado Then 'CONCEPTO CAPTURADO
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
    ''' Writes concept 29 too, but chooses by value instead of the Capturado flag: the first
    ''' non-zero of Cap1, Cap2, Cap3 wins, so Cap1 0, Cap2 150, Cap3 80 gives 150. When all three
    ''' are zero, Total is not reset and keeps its incoming value, which is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then 'CONCEPTO CAPTURADO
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
    ''' Year-end bonus against a yearly exemption. When captured, a non-zero Cap1 is read as days
    ''' and multiplied by SueldoDiario, otherwise Cap2 is taken as an amount, otherwise zero; when
    ''' not captured, Cap1 is always read as days, so a zero Cap1 yields zero.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then 'CONCEPTO CAPTURADO
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario 'ACTUALIZA CANTIDAD 
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If

            Else 'CONCEPTO NO CAPTURADO
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario 'ACTUALIZA CANTIDAD 
            End If

            'EXENTO 30*UMA O *Salario Minimo
            Dim mEXENTO_TOTAL As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The exemption cap is 30 days of UMA or of minimum wage, e.g. 30 × 100 = 3000. The
            ' text forms of the cap and the amount already exempted this year under EX30 are
            ' compared; if equal nothing remains exempt, otherwise the prior exemption is
            ' subtracted, so 1000 already exempted leaves 2000.
            If CStr(mEXENTO_TOTAL) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mEXENTO_TOTAL = 0 'ACUMULADO ANTERIOR IGUAL A LO EXENTO, SE PONE EL EXENTO A CERO
            Else
                mEXENTO_TOTAL -= mANUALES.Item("EX30").AcumuladoAnual 'MES A MES SE VA RESTANDO EL EXENTO YA DESCONTADO
            End If
            ' Clamps the remaining exemption at zero when more than the cap was already exempted
            ' during the year.
            mEXENTO_TOTAL = IIf(mEXENTO_TOTAL <= 0, 0, mEXENTO_TOTAL)

            With mCONCEPTOS
                ' With 2000 remaining and a total of 2500, EX30 and Exento become 2000, PGR2 grows
                ' by 500 and Gravado is 500; a total of 1800 is fully exempt and adds 0 to PGR2.
                If .Item("30").Total > mEXENTO_TOTAL Then
                    .Item("EX30").Total = mEXENTO_TOTAL
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mEXENTO_TOTAL
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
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
    ''' Alternate year-end bonus calculation whose exemption is a flat 30 days of the chosen rate on
    ''' every call, not reduced by the yearly EX30 accumulation. It adds nothing to PGR2 and
    ''' finishes by copying the exempt part into EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mEXENTO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                Dim mCONFIANZA As Integer
                ' Days in the month of the period's start date; used only to decide the extra day
                ' in the uncaptured branch.
                Dim mDIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                If .Item("30").Capturado Then 'CONCEPTO CAPTURADO
                    ' A captured value is taken as an amount here, not as days as in
                    ' p_30_AGUINALDO_.
                    .Item("30").Total = .Item("30").Cap1
                    If mEXENTO > .Item("30").Total Then 'si el exneto es mayor al aguinaldo se pasa todo el aguinaldo a exento
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0

                    Else 'si el aguinaldo es mayor a lo exento se resta al aguinaldo lo Exento y lo que sobra es el gravado.
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If

                Else 'CONCEPTO NO CAPTURADO

                    mCONFIANZA = 0
                    ' One extra day is paid only when all five conditions hold: a 31-day month, a
                    ' period category starting with Q, the period marked as month end, a worker
                    ' type starting with C, and PagoConfianza enabled. And evaluates every
                    ' operand.
                    If mDIAS_MES = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        mCONFIANZA = 1
                    End If

                    ' The year of service is the completed years plus one. A hire in December and
                    ' a period ending the next January give 0 + 1 = 1.
                    Dim mYEARS As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Finds the integration row for the worker type and year of service; single
                    ' quotes in the type are doubled so the DataTable.Select filter text stays
                    ' well formed.
                    Dim rows() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND " & _
                        "antiguedad = '" & mYEARS & "'")

                    Dim mCANT As Double
                    ' With no matching row mCANT stays 0, so Total and both parts come out zero;
                    ' CInt rounds the stored day count before dividing by 365.
                    If rows.Length > 0 Then
                        mCANT = CInt(rows(0).Item("dias_aguinaldo")) / 365
                    End If
                    ' Cap1 is overwritten with the daily factor, so after an uncaptured run it
                    ' holds that factor rather than a captured figure.
                    .Item("30").Cap1 = mCANT
                    ' Example: 15 bonus days give 15/365; with DNOM 15, DPEND 0 and the extra day
                    ' that is 16 days, and at SueldoDiario 365 the total is 15/365 × 16 × 365 =
                    ' 240.
                    .Item("30").Total = mCANT * (.Item("DNOM").Total + .Item("DPEND").Total + mCONFIANZA) * mTRABAJADOR.SueldoDiario  'ACTUALIZA CANTIDAD 

                    'CALCULA TOTAL 
                    If mEXENTO > .Item("30").Total Then 'si el exneto es mayor al aguinaldo se pasa todo el aguinaldo a exento
                        ' With a cap of 3000 a 240 total is entirely exempt; only a total above
                        ' the cap splits into 3000 exempt and the rest taxed.
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0

                    Else 'si el aguinaldo es mayor a lo exento se resta al aguinaldo lo Exento y lo que sobra es el gravado.
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If

                End If

                ' EX30 mirrors Exento on both branches, so it holds only this period's exempt
                ' amount.
                .Item("EX30").Total = .Item("30").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment: when captured, the first non-zero of Cap1 to Cap3 becomes the total,
    ''' or zero; when not captured, Total keeps its incoming value and is still split below.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("31").Capturado Then 'CONCEPTO CAPTURADO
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


                ' Exemption is 15 days of UMA or minimum wage, e.g. 1500 at a rate of 100; a 2000
                ' total sets EX31 and Exento to 1500, adds 500 to PGR2 and leaves Gravado 500,
                ' while a 1200 total is fully exempt and adds 0.
                Dim mEXENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXENTO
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
    ''' Takes Cap1 when captured; unlike 27D the total is not reset first, so an uncaptured 31A
    ''' keeps its incoming value, which is still added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then 'CONCEPTO CAPTURADO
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
    ''' When captured, Cap1, else Cap2, else zero becomes the total; uncaptured keeps the incoming
    ''' value. The whole total goes into PGR2 rather than PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Punctuality bonus. When captured, the first non-zero of Cap1 to Cap3 is used as is;
    ''' otherwise it is derived from parameters for eligible workers and capped at one day's rate
    ''' per payroll day.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mMIN As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDIAS As Double = mCONCEPTOS.Item("DNOM").Total
            ' The rate is UMA only when AplicaUma is exactly "SI"; e.g. rate 100 and DNOM 15 give
            ' a limit of 1500.
            Dim mLIMITE_TOTAL As Double = mUMA * mDIAS

            With mCONCEPTOS.Item("40")

                If .Capturado = True Then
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
                    ' Only CategoriaFactor "C" with one of the four listed worker types is
                    ' computed; for anyone else, or when both parameters are zero, Total keeps its
                    ' incoming value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" AndAlso (mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or _
                                                       mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or _
                                                       mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or _
                                                       mTRABAJADOR.TipoTrabajador.Trim = "SAJ") Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' The per-day setting takes precedence over the flat amount Cc: rate
                            ' 100, Cp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13 = 130.
                            .Total = (mUMA * gPARAMS02.PremioPuntualidadCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    End If

                    ' The cap applies only on the uncaptured path, also to an incoming value left
                    ' untouched above; with a 1500 limit a computed 1600 becomes 1500, while
                    ' captured amounts are never capped.
                    If .Total >= mLIMITE_TOTAL Then
                        .Total = mLIMITE_TOTAL
                    End If
                End If

                ' Fully taxed, and unlike 40B the total is not added to PGR1 or PGR2.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bonus 40B is either taken from Cap1 when captured or set by fixed amounts chosen by company,
    ''' branch and position prefix, then added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'Para la compañia 005 sucursal 012 y 001 hermosillo lista de raya tipo A Auxiliar
            With mCONCEPTOS
                Dim mAUS As Double
                If .Item("40B").Capturado Then 'si no la capturaron se calcula
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absence days beyond DIAST, floored at zero: DAUS 2 and DIAST 1 give 1, DAUS
                    ' 1 and DIAST 3 give 0.
                    mAUS = .Item("DAUS").Total - .Item("DIAST").Total
                    mAUS = IIf(mAUS < 0, 0, mAUS)
                    ' The checks run in sequence and later ones overwrite earlier ones; the
                    ' prefixes 188, 187 and 32 cannot match the same position, so at most one of
                    ' these three sets the amount.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' Any remaining absence cancels the amount just set for those same positions,
                    ' so a 188 position with mAUS 1 ends at 0 instead of 300.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 2) = "32" Or _
                        Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "187") AndAlso mAUS > 0 Then
                        .Item("40B").Total = 0
                    End If

                    ' Checked last and only for company 005, so it never overlaps the 001 rules;
                    ' if no rule applies, Total keeps its incoming value, which is still added to
                    ' PGR1.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim(), 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If
                End If

                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus computed exactly like the punctuality bonus for 40, but using
    ''' PremioAsistenciaCp and PremioAsistenciaCc.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mMIN As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mDIAS As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mLIMITE_TOTAL As Double = mUMA * mDIAS

            With mCONCEPTOS.Item("41")

                If .Capturado = True Then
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
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" AndAlso (mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or _
                                                       mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or _
                                                       mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or _
                                                       mTRABAJADOR.TipoTrabajador.Trim = "SAJ") Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            ' Same formula as for 40: rate 100, Cp 0.1, DVIG 15 and DAUS 2 give
                            ' 130, before the DNOM-based cap below.
                            .Total = (mUMA * gPARAMS02.PremioAsistenciaCp) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    End If

                    ' Limited to one day's rate per payroll day only on the uncaptured path;
                    ' captured amounts pass through unchanged.
                    If .Total >= mLIMITE_TOTAL Then
                        .Total = mLIMITE_TOTAL
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Cap1 when captured; otherwise the incoming total is kept as is. The result is fully
    ''' taxed and added to no accumulator.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41A").Capturado Then 'si no la capturaron se calcula
                    .Item("41A").Total = .Item("41A").Cap1
                End If

                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

End Class
