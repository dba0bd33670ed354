' Computes payroll perceptions for concepts 27E through 41C. Each method reads the captured inputs
' (Capturado, Cap1 to Cap3) of one entry in the shared concept collection and writes that entry's
' Total, Exento and Gravado. Many methods also add to the group accumulators PGR1 or PGR2 in the
' same collection. Some read day counters such as DNOM, DVIG, DAUS and DPEND, so those must
' already hold their totals, and each method must run only once per calculation. The exempt parts
' of aguinaldo and PTU are capped at a multiple of the daily UMA or minimum wage from gPARAMS02;
' for aguinaldo the cap is reduced by the yearly EX30 accumulation. Each method catches its own
' errors and shows them in a message box, so values written before a failure stay in place.
Imports System.Data.OleDb

Partial Public Class CLS_LORROREN : Implements I_FORMULARIO

#Region " PERCEPCIONES "
    ''' <summary>
    ''' Results go into the concept entries; no Return statement is reached. Total is reset and then
    ''' takes Cap1 only when the concept is captured, so an uncaptured 27E adds zero to PGR1. Exento
    ''' is fixed at zero, so Gravado always equals Total.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Resetting first keeps a Total left from an earlier calculation from being added
                ' to PGR1 again. PGR1 itself is only incremented here and never reset, so a second
                ' call in the same calculation counts the amount twice.
                .Item("27E").Total = 0
                If mCONCEPTOS("27E").Capturado Then
                    .Item("27E").Total = mCONCEPTOS.Item("27E").Cap1
                End If
                'suma al total de percepciones //TOTSD
                .Item("PGR1").Total += mCONCEPTOS.Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = mCONCEPTOS.Item("27E").Total - mCONCEPTOS.Item("27E").Exento
            End With
        Catch ex As Exception
            ' Any exception is shown to the user and swallowed. The calculation goes on with
            ' whatever entries were already written.
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as p_27E_UTILES_ESCOLARES_, applied to concept 28: reset, take Cap1 when
    ''' captured, add to PGR1, and mark everything taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("28").Total = 0
                If mCONCEPTOS("28").Capturado Then
                    .Item("28").Total = mCONCEPTOS.Item("28").Cap1
                End If
                'suma al total de percepciones //TOTSD
                .Item("PGR1").Total += mCONCEPTOS.Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = mCONCEPTOS.Item("28").Total - mCONCEPTOS.Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as p_27E_UTILES_ESCOLARES_, applied to concept 29.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("29").Total = 0
                If mCONCEPTOS("29").Capturado Then
                    .Item("29").Total = mCONCEPTOS.Item("29").Cap1
                End If
                'suma al total de percepciones //TOTSD
                .Item("PGR1").Total += mCONCEPTOS.Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = mCONCEPTOS.Item("29").Total - mCONCEPTOS.Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as p_27E_UTILES_ESCOLARES_, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("29B").Total = 0
                If mCONCEPTOS("29B").Capturado Then
                    .Item("29B").Total = mCONCEPTOS.Item("29B").Cap1
                End If
                'suma al total de percepciones //TOTSD
                .Item("PGR1").Total += mCONCEPTOS.Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = mCONCEPTOS.Item("29B").Total - mCONCEPTOS.Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same "29" entry as p_29_BONO_ but never checks Capturado. It takes the first
    ''' non-zero of Cap1, Cap2 and Cap3; for example Cap1 0 and Cap2 500 give a Total of 500. When
    ''' all three are zero, Total is not reset, and its prior value is still added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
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
                'suma al total de percepciones //TOTSD
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'SE SUMAN AL TOTAL DE PERCEPCIONES //TOTSD
            '673.5

            If mCONCEPTOS.Item("30").Capturado Then
                ' When captured, Cap1 counts days paid at SueldoDiario, so 10 days at 300 give
                ' 3000. Only when Cap1 is zero is Cap2 taken as a ready amount; when both are zero
                ' the total is zero.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    'El usuario especifico el total en DIAS - DIAS PAGADOS/DIAS
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as a number of days, so a zero Cap1 gives
                ' a zero aguinaldo.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            ' The exempt ceiling is 30 daily UMAs or 30 daily minimum wages, chosen by the
            ' concept's Exento_UMA flag. A daily value of 100 gives 3000.
            Dim dAgui As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            'VERIFICAR SI YA SE APLICO PARTE EXENTA
            If CStr(dAgui) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                dAgui = 0
            Else
                dAgui -= mANUALES.Item("EX30").AcumuladoAnual
            End If


            ' The clamp keeps the remaining exemption from going negative when the year's
            ' accumulation already exceeds the ceiling.
            dAgui = IIf(dAgui <= 0, 0, dAgui)

            ' Only the taxable part of the aguinaldo goes into PGR2. For example, a ceiling of
            ' 3000 with 1000 accumulated leaves 2000. A total of 2500 then gives EX30 2000,
            ' Gravado 500 and PGR2 plus 500.
            If mCONCEPTOS.Item("30").Total > dAgui Then
                mCONCEPTOS.Item("EX30").Total = dAgui
                'suma al total de percepciones //TOTSD
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = dAgui
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The total does not exceed the remaining exemption, so the whole amount is exempt
                ' and the PGR2 increment below is zero. For example, a total of 1500 against 2000
                ' remaining makes all 1500 exempt.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                'suma al total de percepciones //TOTSD
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Instead of taking captured days, this method computes the aguinaldo as a share of the days
    ''' in the period. The share comes from a per-worker-type table looked up by seniority, and the
    ''' result is split against the same 30-day ceiling.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'SE SUMAN AL TOTAL DE PERCEPCIONES //TOTSD
            '673.5
            Dim mATS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            With mATS
                ' This version limits the 30-day exemption by the yearly EX30 accumulation,
                ' never below zero, and does not add to PGR2.
                Dim dAgui As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                dAgui -= mANUALES.Item("EX30").AcumuladoAnual
                dAgui = IIf(dAgui <= 0, 0, dAgui)
                Dim iANTIGUEDAD As Integer
                Dim iDIASMES As Integer
                Dim aux_pago_conf As Integer
                ' Holds the number of days in the calendar month where the period starts. It is
                ' used only to detect a 31-day month.
                iDIASMES = System.DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                'AGREGAR DIAS DE PAGO DE CONFIANZA A LAS DOS QUINCENA CUANDO TENGAS ANTIGUEDAD EN CONFIANZA Y QUE AUN NO HAS PAGADO
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' If the remaining exemption exceeds the total, the whole total is exempt.
                    ' Otherwise exactly dAgui is exempt and the rest is taxable. Equal values go
                    ' to the else branch and give the same split.
                    If dAgui > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = dAgui
                        .Item("30").Gravado = .Item("30").Total - dAgui
                    End If
                    ' EX30 records this period's exempt part so that it matches Exento.
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    aux_pago_conf = 0

                    ' One extra day is added only when all five conditions hold: the month has 31
                    ' days, the period category starts with Q, the period is flagged as month end,
                    ' the worker type starts with C, and gPARAMS02.PagoConfianza is set.
                    If iDIASMES = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        aux_pago_conf = 1
                    End If

                    ' Completed years of service are counted and 1 is added. A worker hired in
                    ' December whose period ends the next January gets 1.
                    iANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    ' Selects the row for the worker type and seniority. Apostrophes in the type
                    ' are doubled so they stay inside the filter's string literal, and seniority
                    ' is compared as a quoted value.
                    Dim filaTipoIntegracion() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") & "' AND antiguedad = '" & iANTIGUEDAD & "'")
                    Dim percent_agui As Double
                    ' If no row matches, percent_agui stays at zero and the aguinaldo computes to
                    ' zero.
                    If filaTipoIntegracion.Length > 0 Then
                        ' dias_aguinaldo divided by 365 gives the aguinaldo earned per day worked.
                        ' For example, 15 days gives about 0.0411.
                        percent_agui = CInt(filaTipoIntegracion(0)("dias_aguinaldo")) / 365
                    End If
                    ' Cap1 is overwritten with this daily fraction, replacing whatever it held
                    ' before.
                    .Item("30").Cap1 = percent_agui
                    ' Worked example: a fraction of 15/365, with DNOM 15, DPEND 0 and one extra
                    ' day, gives 16 days. At a SueldoDiario of 365 that is 15/365 × 16 × 365 =
                    ' 240.
                    .Item("30").Total = percent_agui * (.Item("DNOM").Total + .Item("DPEND").Total + aux_pago_conf) * mTRAB.SueldoDiario
                    If dAgui > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = dAgui
                        .Item("30").Gravado = .Item("30").Total - dAgui
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'SE SUMAN AL TOTAL DE PERCEPCIONES //TOTSD
            With mCONCEPTOS
                ' When captured, the first non-zero of Cap1, Cap2 and Cap3 becomes the Total, or
                ' zero if all three are zero. When not captured, Total keeps whatever value it
                ' already held.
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
                ' The exempt ceiling is 15 daily UMAs or 15 daily minimum wages. No annual
                ' accumulation is consulted, so each call grants the full ceiling again.
                Dim dPTU As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Worked example: a daily value of 100 gives a ceiling of 1500. A total of 2000
                ' gives EX31 1500, Gravado 500 and PGR2 plus 500. A total of 1200 is all exempt
                ' and adds zero.
                If .Item("31").Total > dPTU Then
                    .Item("EX31").Total = dPTU
                    'suma al total de percepciones //TOTSD
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = dPTU
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    'suma al total de percepciones //TOTSD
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
    ''' Takes Cap1 when captured. Unlike 27E, Total is not reset first, so an uncaptured 31A keeps
    ''' its prior value and adds it to PGR1. The whole amount is taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'SE SUMAN AL TOTAL DE PERCEPCIONES //TOTSD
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
    ''' Takes Cap1, or Cap2 when Cap1 is zero, or zero when both are zero. An uncaptured entry keeps
    ''' its prior Total. The amount goes to PGR2 rather than PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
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
                'suma al total de percepciones //TOTSD
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region " OBLIGADAS A INTEGRAR "
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                '754
                Dim dUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SM As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim dDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                ' Caps the computed premium at the daily base times the DNOM days. The base is the
                ' UMA when AplicaUma is "SI" and the minimum wage otherwise; for example, 100 × 15
                ' days gives 1500.
                Dim dTOPE As Double = dUMA * dDNOM

                'PUNTUALIDAD
                With mCONCEPTOS.Item("40")
                    ' When captured, the first non-zero of Cap1, Cap2 and Cap3 is used, or zero.
                    ' The cap below is not applied to captured amounts.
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
                        ' Only the whole codes CEN, CJH and CAM of the list match.
                        If InStr(",CEN,CJH,CAM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") > 0 Then
                            'Es un trabajador de confianza, es decir, que lleva control de hora de llegada y salida
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                ' The rate-based premium is daily base × PremioPuntualidadCp ×
                                ' (DVIG − DAUS); for example 100 × 0.1 × (15 − 2) = 130. The fixed
                                ' PremioPuntualidadCc amount is used only when Cp is not positive.
                                .Total = dUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                'Esta en un contrato colectivo
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        End If
                        ' The cap applies to every uncaptured case, including one where no rate
                        ' was positive and Total kept an earlier value.
                        If .Total >= dTOPE Then
                            .Total = dTOPE
                        End If
                    End If
                    ' The premium is fully taxable. This method adds nothing to PGR1 or PGR2.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Takes Cap1 when captured. Otherwise only factor type SAK computes SueldoDiario ×
                ' PremioPuntualidadSp × (DVIG + DPEND − DAUS); for example 300 × 0.1 × (15 + 0 −
                ' 1) = 420. Any other type leaves Total untouched.
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                ElseIf mTRABAJADOR.TipoFactor.Trim = "SAK" Then
                    'SALARIO ASIMILADO A AGRICOLA
                    .Item("40B").Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadSp * (.Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total)
                End If
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same steps as p_40_PremioPuntualidad, with the same worker-type list and the
    ''' same cap of daily base times DNOM. It uses the PremioAsistenciaCp and PremioAsistenciaCc
    ''' parameters instead.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR

                '754
                Dim dUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SM As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim dDNOM As Double = mCONCEPTOS.Item("DNOM").Total
                Dim dTOPE As Double = dUMA * dDNOM

                'ASISTENCIA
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
                        If InStr(",CEN,CJH,CAM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") > 0 Then
                            'Es un trabajador de confianza, es decir, que lleva control de hora de llegada y salida
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                ' For example, a base of 100 at a rate of 0.05 with 15 days in
                                ' force and 1 absence gives 100 × 0.05 × 14 = 70, which is kept
                                ' because it is below the cap.
                                .Total = dUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                'Esta en un contrato colectivo
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        End If
                        ' Prevents the premium from exceeding the daily base times DNOM. The cap
                        ' is skipped when the concept was captured.
                        If .Total >= dTOPE Then
                            .Total = dTOPE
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
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' Cap2 is checked before Cap1, the reverse of the other methods. Any non-zero
                    ' Cap2 wins even when Cap1 is also set.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2 'Por faltas
                    Else
                        .Item("41A").Total = .Item("41A").Cap1   'Completo
                    End If
                ElseIf mTRABAJADOR.TipoFactor.Trim = "SAK" Then
                    'SALARIO ASIMILADO A AGRICOLA
                    .Item("41A").Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * (.Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total)
                End If
                ' Uncaptured non-SAK workers keep their earlier Total here, and the whole of it is
                ' treated as taxable.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Only a captured Cap1 sets the total. Otherwise Total is left as it was, and
                ' nothing is added to an accumulator.
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                End If

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' 41C is the only premium in this region that adds to PGR1. The copy written into 40B
            ' is not added there.
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' Cap1 counts days paid at SueldoDiario, and the result replaces whatever 40B
                    ' held. If p_40B_PREMIO_PUNTUALIDAD_A_ runs afterwards with 40B captured or a
                    ' SAK worker, it overwrites this copy.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' ASISTENCIA PERFECTA
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    'PREMIO CC/002 - CABOS
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    'Bajamiento de bono por retardos
                    If Not (.Item("DAUS").Total - .Item("DIASO").Total = 0) Or Not (.Item("DIASR").Total = 0) Then
                        .Item("41C").Total = 0
                    End If

                    ' ASISTENCIA PERFECTA
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                'suma al total de percepciones //TOTSD
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
