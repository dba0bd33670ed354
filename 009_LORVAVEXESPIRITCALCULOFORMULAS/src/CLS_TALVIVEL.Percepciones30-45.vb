' Computes payroll concepts "30" through "45" for one worker and period, reading and writing
' entries of the shared concept collection by code. Most methods first settle a concept's Total:
' when the concept is Capturado they take the manually entered Cap1/Cap2/Cap3 values, and
' otherwise they use a formula. They then split that Total into Exento and Gravado and add the
' taxed share onto running totals such as "PGR1", "PGR2", "PGR3" or "EXEN". Because those running
' totals are incremented rather than assigned, each method should run once per calculation, and
' some depend on others running first: p_41 zeroes "40", and p_44Z consumes and clears "44", "44A"
' and "28". None of the functions returns a value; each catches its own exceptions and shows them
' in a message box, keeping whatever it wrote before the failure.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_TALVIVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Settles concept "30" and splits it against an exemption ceiling that shrinks as "EX30"
    ''' accumulates over the year in mANUALES.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Captured: Cap1 is multiplied by SueldoDiario, while Cap2 is taken as a finished
            ' amount. Cap1 wins when both are nonzero, and both zero give a Total of 0.
            If mCONCEPTOS("30").Capturado = True Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' Uncaptured uses the same Cap1 × SueldoDiario formula, so a Cap1 of 0 yields 0.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            ' The ceiling is the GetSalarioMinimo_ value times 30, less the annual "EX30" already
            ' accumulated, floored at 0. Example: a minimum wage of 100 gives 3000, and with 1000
            ' already exempt this year the ceiling is 2000.
            Dim pExcento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            pExcento -= mANUALES("EX30").AcumuladoAnual
            pExcento = IIf(pExcento < 0, 0, pExcento)
            ' Continuing the example, a Total of 2500 puts 2000 in "EX30" and Exento and adds 500
            ' to "PGR2" and Gravado. A Total of 1500 is wholly exempt and adds 0 to "PGR2".
            If mCONCEPTOS("30").Total > pExcento Then
                mCONCEPTOS("EX30").Total = pExcento
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = pExcento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same split as p_30 but for concept "31": the ceiling is 15 times the minimum wage with no
    ''' annual deduction, and the taxed part goes to "PGR3".
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '---------------------------------------------------------------------------
                If .Item("31").Capturado = True Then
                    ' Only the captured case sets Total, from the first nonzero of Cap1, Cap2,
                    ' Cap3. An uncaptured "31" keeps whatever Total it already holds.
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
                ' Example: a minimum wage of 100 gives a ceiling of 1500, so a Total of 2000 makes
                ' 1500 exempt and adds 500 to "PGR3" and Gravado.
                Dim pExcento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                If .Item("31").Total > pExcento Then
                    .Item("EX31").Total = pExcento
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = pExcento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try


    End Function
    '----------------------------------------------------------------------------------------------------------------------
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '---------------------------------------------------------------------------
                If .Item("31A").Capturado = True Then
                    ' Captured: a nonzero Cap3 is taken directly; otherwise Total is Cap1 × Cap2,
                    ' e.g. 10 × 50 = 500. Uncaptured keeps its prior Total.
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                '---------------------------------------------------------------------------
                .Item("PGR2").Total += .Item("31A").Total
                ' Nothing is exempt, so the full Total has gone to "PGR2" and Gravado equals
                ' Total.
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try


    End Function

    '------------------------------------------------------------------------------------------------
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured Total is Cap1, else Cap2, else 0; an uncaptured "32B" keeps its prior
                ' Total. The whole Total is then added to "PGR2" and taxed.
                If mCONCEPTOS("32B").Capturado = True Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                '----------------------------------------------------------------------------------------------------------
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When captured, takes the first nonzero Cap. Otherwise derives a bonus from the worked days
    ''' in the period and cancels it on absences.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim pSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf

                    Dim pDIAS_FALTAS_RET As Double = 0
                    Dim pDIAS_FALTAS As Integer = 0
                    Dim mREGISTROS As String = ""
                    '--------------------------------------------------------------------------------------------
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
                            '------------------------------------------------------------------------------------------------
                            mREGISTROS = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                         "(fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and " &
                                         "fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            ' Counts gdtFALTAS rows for this worker's Clave with tipo 'R' whose
                            ' fha194 lies between the period dates written as dd/MM/yyyy.
                            ' Apostrophes in Clave are doubled so they cannot end the filter's
                            ' string literal; only the row count is kept.
                            pDIAS_FALTAS_RET = gdtFALTAS.Select(mREGISTROS).Length
                            '------------------------------------------------------------------------------------------------
                            mREGISTROS = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                         "(fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and " &
                                         "fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') " &
                                         "and (tipo IN ('F','S'))"
                            ' A second count of rows with tipo 'F' or 'S' in the same range; any
                            ' such row cancels the bonus below.
                            pDIAS_FALTAS = gdtFALTAS.Select(mREGISTROS).Length
                            '-----------------------------------------------------------------

                            Dim pAX As Double = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - mCONCEPTOS.Item("DAUS").Total)

                            ' The base is SueldoDiario × (DVIG + DVAC + DIASC − DAUS), so those
                            ' day concepts must already be filled. CategoriaFactor "C" uses
                            ' PremioPuntualidadCp and anything else uses PremioPuntualidadSp.
                            ' Example: SueldoDiario 200 and 15 + 0 + 0 − 1 = 14 days give 2800
                            ' times the factor.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Total = pAX * gPARAMS02.PremioPuntualidadCp
                            Else
                                .Total = pAX * gPARAMS02.PremioPuntualidadSp
                            End If
                            pDIAS_FALTAS_RET = pDIAS_FALTAS_RET / 3
                            ' The bonus becomes 0 when "DIASR" is 3 or more or any 'F'/'S' row was
                            ' found. The 'R' row count does not enter this test.
                            If mCONCEPTOS.Item("DIASR").Total >= 3 Or pDIAS_FALTAS > 0 Then .Total = 0
                        End If
                    End With
                    With mCONCEPTOS.Item("40")
                        ' The premium is fully taxed, but unlike concepts 30–32B nothing is added
                        ' to a PGR total here.
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
    '-------------------------------------------------------------------------------------
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same day-based calculation as p_40, using the PremioAsistencia factors and a "DIASR"
        ' threshold of 4.
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim pSALARIO_MINIMO As Double = gPARAMS02.SalarioMinimoDf

                    Dim pDIAS_FALTAS_RET As Double = 0
                    Dim pDIAS_FALTAS As Integer = 0
                    Dim mREGISTROS As String = ""
                    '--------------------------------------------------------------------------------------------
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
                            '------------------------------------------------------------------------------------------------
                            mREGISTROS = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                         "(fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and " &
                                         "fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            ' Same 'R' and 'F'/'S' row counts as in p_40, run only for an
                            ' uncaptured "41".
                            pDIAS_FALTAS_RET = gdtFALTAS.Select(mREGISTROS).Length
                            '------------------------------------------------------------------------------------------------
                            mREGISTROS = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                         "(fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and " &
                                         "fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') " &
                                         "and (tipo IN ('F','S'))"
                            pDIAS_FALTAS = gdtFALTAS.Select(mREGISTROS).Length
                            '-----------------------------------------------------------------

                            Dim pAX As Double = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - mCONCEPTOS.Item("DAUS").Total)

                            ' CategoriaFactor "C" selects PremioAsistenciaCp; any other value
                            ' selects PremioAsistenciaSp.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Total = pAX * gPARAMS02.PremioAsistenciaCp
                            Else
                                .Total = pAX * gPARAMS02.PremioAsistenciaSp
                            End If
                        End If
                    End With
                    pDIAS_FALTAS_RET = pDIAS_FALTAS_RET / 4
                    '------------------------------------------------------------
                    If mCONCEPTOS.Item("DIASR").Total >= 4 Or pDIAS_FALTAS > 0 Then
                        ' This cancellation sits outside the captured test, so a captured "41" is
                        ' also zeroed when "DIASR" reaches 4. In that case the 'F'/'S' rows were
                        ' never counted and only "DIASR" decides. It also zeroes "40", so this
                        ' method has to run after p_40 for that to stick.
                        mCONCEPTOS.Item("41").Total = 0
                        mCONCEPTOS.Item("40").Total = 0

                    End If
                    With mCONCEPTOS.Item("41")
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try


    End Function
    '28,42,42A,43,43A,44
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        ' Computes "42" from a captured amount or from days × SueldoDiario × factor. It then caps
        ' the result at half of a minimum-wage-based limit and records all of it as exempt in
        ' "EX42" and "EXEN".
        Try
            ' actualizar el fondo de ahorro del trabajador 
            Dim pFONDO_AHORRO, pDIAS_FONDO_AHORRO, pVALOR_FONDO_AHORRO, pSALARIO_MINIMO As Double
            Dim pDIAS_CI As Double = 0
            With mPERIODO
                With mTRABAJADOR
                    Dim mCOL_CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                    '----------------------------------------------------------------------------------------------------------------------
                    pSALARIO_MINIMO = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                    ' The limit is minimum wage × 30.4166 × 10 × 0.13, halved. Example: a minimum
                    ' wage of 100 gives 3954.158, so the cap is 1977.079.
                    Dim pMAXIMO_FONDO_AHORRO As Double = pSALARIO_MINIMO / 2
                    Dim pFACTOR_123 As Double = mPERIODO.Dias
                    '------------------------------------------------------------------------------------------------
                    If mCONCEPTOS.Item("42").Capturado = True Then    '--------------------------
                        ' Captured: only Cap1 counts, and a zero Cap1 gives 0.
                        If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                            mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            pVALOR_FONDO_AHORRO = mCONCEPTOS.Item("42").Total
                        Else
                            pVALOR_FONDO_AHORRO = 0
                            mCONCEPTOS.Item("42").Total = pVALOR_FONDO_AHORRO
                        End If
                        ' In calculation mode "F", a concept whose IsFiniquito is 0 is wiped: all
                        ' Caps and Total become 0 and Capturado becomes False, and those changes
                        ' remain on the concept after this call.
                        If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                            pVALOR_FONDO_AHORRO = 0
                            mCONCEPTOS.Item("42").Cap1 = pVALOR_FONDO_AHORRO
                            mCONCEPTOS.Item("42").Cap2 = pVALOR_FONDO_AHORRO
                            mCONCEPTOS.Item("42").Cap3 = pVALOR_FONDO_AHORRO
                            mCONCEPTOS.Item("42").Total = pVALOR_FONDO_AHORRO
                            mCONCEPTOS.Item("42").Capturado = False
                        End If
                        ' These Exento/Gravado values are overwritten at the end of the method.
                        mCOL_CON.Item("42").Exento = pVALOR_FONDO_AHORRO
                        mCOL_CON.Item("42").Gravado = mCOL_CON.Item("42").Total - mCOL_CON.Item("42").Exento

                        '------------------------------------------------------------------------------------------------
                    Else
                        pDIAS_FONDO_AHORRO = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total)
                        Dim pDIAS_FONDO_AHORRO_VAC As Double = mCONCEPTOS.Item("DVAC").Total
                        Dim pDIAS_FONDO_AHORRO_CI As Double = mCONCEPTOS.Item("DIASC").Total
                        Dim pDIAS_FONDO_AHORRO_PD As Double = mCONCEPTOS.Item("DPEND").Total
                        Dim pDIAS_FONDO_AHORRO_DS As Double = mCONCEPTOS.Item("DDESC").Total
                        Dim pDIAS_FONDO_AHORRO_HE As Double = mCONCEPTOS.Item("SEPD").Total
                        Dim pDIAS_FONDO_AHORRO_AU As Double = mCONCEPTOS.Item("DAUS").Total
                        ' Days are DVIG + DVAC + DIASC − DAUS, floored at 0; this replaces the
                        ' earlier sum that included SEPD.
                        pDIAS_FONDO_AHORRO = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - pDIAS_FONDO_AHORRO_AU
                        If pDIAS_FONDO_AHORRO <= 0 Then pDIAS_FONDO_AHORRO = 0
                        '-------------------------------------------------------------------------------------------
                        Dim pCP_SP = 0.0
                        ' The first character of TipoTrabajador picks the factor: "S" uses
                        ' FondoAhorroSp, and anything else, including an empty value, uses
                        ' FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            pCP_SP = gPARAMS02.FondoAhorroSp
                        Else
                            pCP_SP = gPARAMS02.FondoAhorroCp
                        End If
                        '--------------------------------------------------------------------------------------------
                        pVALOR_FONDO_AHORRO = mTRABAJADOR.SueldoDiario * pDIAS_FONDO_AHORRO * pCP_SP
                        '------------------------------------------------------------------------------------------------
                        mCOL_CON.Item("42").Cap1 = pDIAS_FONDO_AHORRO
                        ' Cap1 holds the day count, and Total is SueldoDiario × days × factor,
                        ' e.g. 300 × 15 × 0.1 = 450.
                        mCOL_CON.Item("42").Total = pVALOR_FONDO_AHORRO
                        If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                            pVALOR_FONDO_AHORRO = 0
                            mCONCEPTOS.Item("42").Cap1 = pVALOR_FONDO_AHORRO
                            mCONCEPTOS.Item("42").Cap2 = pVALOR_FONDO_AHORRO
                            mCONCEPTOS.Item("42").Cap3 = pVALOR_FONDO_AHORRO
                            mCONCEPTOS.Item("42").Total = pVALOR_FONDO_AHORRO
                            mCONCEPTOS.Item("42").Capturado = False
                        End If
                    End If
                    ' The cap applies to both branches. With the 1977.079 cap from the example,
                    ' 450 passes unchanged and 2500 is cut to 1977.079. After an "F" reset the
                    ' value is 0 and stays 0.
                    If pVALOR_FONDO_AHORRO > pMAXIMO_FONDO_AHORRO Then pVALOR_FONDO_AHORRO = pMAXIMO_FONDO_AHORRO
                    '--------------------------------------------------------------------------------------------------------------------------
                    mCONCEPTOS.Item("42").Total = pVALOR_FONDO_AHORRO
                    ' The whole amount is exempt: it goes to "EX42" and is added to "EXEN", and
                    ' Gravado ends at 0.
                    mCONCEPTOS.Item("EX42").Total = pVALOR_FONDO_AHORRO
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total
                    mCOL_CON.Item("42").Exento = pVALOR_FONDO_AHORRO
                    mCOL_CON.Item("42").Gravado = mCOL_CON.Item("42").Total - mCOL_CON.Item("42").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured "42A" takes the first nonzero Cap, and uncaptured keeps its prior Total. Exento and
    ''' Gravado are both forced to 0 whatever the Total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("42A")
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
                End If
                '--------------------------
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' There is no Capturado test: the first nonzero Cap sets Total, and with all three at zero the
    ''' previous Total is kept. The whole Total is then added to "PGR1" as taxed.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                '------------------------------------------
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured "44" takes the first nonzero Cap. Uncaptured takes the "54" balance from mSALDOS
    ''' when that entry exists and otherwise keeps its prior Total. Exento and Gravado are set to 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    If mSALDOS.Item("54") IsNot Nothing Then .Total = mSALDOS.Item("54").Saldo
                End If
            End With
            With mCONCEPTOS.Item("44")
                '--------------------------
                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_44_DevolucionFondoAhorroTrabajador for "44A", drawing on the "54A" balance in
    ''' mSALDOS.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    If mSALDOS.Item("54A") IsNot Nothing Then .Total = mSALDOS.Item("54A").Saldo
                End If
            End With
            With mCONCEPTOS.Item("44A")
                '--------------------------
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Writes concept "43", the same entry p_43_ValesGasolina_ fills, so when both run the later
    ''' one can overwrite Total. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                    ' Division binds before subtraction: the "54" annual accumulation minus half
                    ' of the "71" Total, e.g. 1000 − 400 / 2 = 800.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured cascade and formula as p_43_LiquidacionFondoAhorroTrabajador, written to
    ''' "43A". It also reads "54" and "71" from the concept collection.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The captured cascade has no zero fallback, so all-zero Caps keep the prior
                ' Total.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Uncaptured sums the three source concepts, e.g. 800 + 800 + 150 = 1750.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The sources are cleared in both branches so their amounts appear only inside
                ' "44Z". This method must therefore follow the ones that fill "44", "44A" and
                ' "28", and a second uncaptured run would leave "44Z" at 0.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                '---------------------------------------------------------------------------------
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the "45" amount, caps and rounds it. The exempt share is recorded under "EX49",
    ''' "EXEN" and concept "49", and the rest goes to "PGR1".
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim pDIFERENCIA As Double = 0
        Dim mTRABAJADOR0 As CLS_TRABAJADORc = Nothing
        Try
            With mTRABAJADOR
                mTRABAJADOR0 = mTRABAJADOR
                With mCONCEPTOS
                    ' The Double day sum is stored in an Integer, so a fractional total is rounded
                    ' to the nearest whole number, with halves going to the even number.
                    Dim pDIAS As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total
                    '------------------------------------------------------
                    Dim pEXENTO = gPARAMS02.SalarioMinimoDf * 30 * 0.4
                    pEXENTO = (pEXENTO / 30) * pDIAS
                    '---------------------------------------------------------------------------------
                    Dim pAX As Double = 0.0
                    Dim pFACTOR As Double = 0.0

                    ' Captured uses only Cap1, and a zero Cap1 gives 0.
                    If .Item("45").Capturado = True Then
                        If .Item("45").Cap1 <> 0 Then
                            pAX = .Item("45").Cap1
                        Else
                            pAX = 0
                        End If
                    Else
                        ' Here "S" selects ValesDespensaSp and anything else selects
                        ' ValesDespensaCp, whereas p_40 and p_41 test CategoriaFactor for "C".
                        If mTRABAJADOR0.CategoriaFactor.Trim = "S" Then
                            pFACTOR = gPARAMS02.ValesDespensaSp
                        Else
                            pFACTOR = gPARAMS02.ValesDespensaCp
                        End If
                        ' Example: SueldoDiario 300 × 15 days × a factor of 0.15 = 675, which the
                        ' next step caps at 600.
                        pAX = (mTRABAJADOR0.SueldoDiario * pDIAS * pFACTOR)
                    End If


                    ' The cap comes first, then rounding: a fraction above 0.5 rounds up, and 0.5
                    ' or less is truncated, so 512.5 becomes 512 and 512.6 becomes 513.
                    If pAX > pEXENTO Then pAX = pEXENTO
                    If pAX - CDec(Decimal.Truncate(CDec(pAX))) > 0.5 Then
                        pAX = CDec(Decimal.Truncate(CDec(pAX))) + 1
                    Else
                        pAX = CDec(Decimal.Truncate(CDec(pAX)))
                    End If
                    '---------------------------------------------------------------------------------
                    .Item("45").Total = pAX


                    '---------------------------------------------------------------------------------
                    Dim pEX45 As Double = IIf(.Item("45").Total <= pEXENTO, .Item("45").Total, pEXENTO)
                    '-------------------------------------------
                    .Item("EX49").Total = pEX45
                    ' Rounding up can push Total past a fractional ceiling, so the exempt part is
                    ' clipped again. A ceiling of 600.7 gives a Total of 601, with 600.7 exempt
                    ' and 0.3 added to "PGR1".
                    .Item("EXEN").Total += .Item("EX49").Total
                    '----------------------------------------
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                    ' The exempt share is stored on concept "49", not on "45".
                    .Item("49").Exento = pEX45

                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End With
            End With
        Catch ex As Exception
            ' mTRABAJADOR0 is assigned at the start of Try so that the message can name the
            ' worker's Clave.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR0.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
End Class
