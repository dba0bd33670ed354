' Computes one worker's payroll concept totals for a period by reading and writing entries of a
' shared concept collection keyed by short codes. Most day-count methods follow one pattern: a
' captured value wins, otherwise the total comes from a worker property or from a count of
' matching rows in the global DataTables held by MOD_TABLAS. Several methods read totals that
' others write. DVIG subtracts DVAC and DPXP, DICG then lowers DVIG, and the voucher calculation
' sums DVIG, DVAC, DPEND and DICG, so the results depend on the order in which callers run them.
' Every method catches all exceptions and shows them in a message box, and any totals set before
' the failure stay as they are.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_NORBEREX : Implements I_FORMULARIO


    '**********************************************************************************
    '   FUNCIONES DE CALCULO 
    '**********************************************************************************
    Public Overridable Function c_45_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Sets concept 45 and the related 49, EX49 and PSGR entries. A captured 45 takes Cap1 as
        ' its amount. Otherwise an amount is worked out only in month-end periods, from the daily
        ' salary, a voucher rate chosen by worker type, and the day counts. The amount is then
        ' capped at 30 days of the minimum base. The part credited to 49 is limited to the monthly
        ' exemption still left after EX49's accumulated monthly amount.
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mSALDIA As Double, mMINIMO As Double, mINCIDENCIA As Double, mMINLEY As Double, mSB As Double, mMONTO As Double
            Dim mANUAL As Double, mEXENTO As Double, mEXENTOMES As Double

            mSALDIA = 0
            mMINIMO = 0
            mINCIDENCIA = 0
            mSB = 0
            mMONTO = 0
            mANUAL = 0

            ' These four totals must already hold this period's values. DICG has also lowered DVIG
            ' by its own days, so those days are counted once here through DICG.
            mINCIDENCIA = oCONCEPTOS.Item("DVIG").Total _
                       + oCONCEPTOS.Item("DVAC").Total _
                       + oCONCEPTOS.Item("DPEND").Total _
                       + oCONCEPTOS.Item("DICG").Total
            'asi es...con negativos
            mMINIMO = IIf(oCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mEXENTO = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Both limits are monthly, 30 times a daily base. For example, a daily base of 100
            ' gives mMINLEY = 3000, and an exempt base of 100 gives mSALDIA = 3000.
            mMINLEY = mMINIMO * 30
            mSALDIA = mEXENTO * 30

            ' Exemption still available this month. For example, 3000 minus an EX49 accumulated
            ' amount of 1200 leaves 1800. An accumulated amount of 3200 gives -200, which the next
            ' line clamps to 0.
            mEXENTOMES = mSALDIA - oANUALES.Item("EX49").AcumuladoMensual

            mEXENTOMES = IIf(mEXENTOMES <= 0, 0, mEXENTOMES)
            ' mSB is chosen by the same AplicaUma test as mMINIMO, so it holds the same daily
            ' base.
            mSB = IIf(oCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' A captured 45 skips the derivation and leaves mANUAL at 0. As a result 49, its
            ' Exento and EX49 are set to 0 below, and all of Cap1 is added to PSGR.
            If oCONCEPTOS.Item("45").Capturado Then
                mMONTO = oCONCEPTOS.Item("45").Cap1
                oCONCEPTOS.Item("45").Total = mMONTO
            Else
                Dim mTIPO As String = oTRABAJADOR.TipoTrabajador.Trim()
                Dim mVALES As Double

                ' Only the first character of the trimmed worker type matters. "S" selects
                ' ValesDespensaSp, and any other value, including an empty one, selects
                ' ValesDespensaCp.
                If Mid(mTIPO, 1, 1) = "S" Then
                    mVALES = gPARAMS02.ValesDespensaSp
                Else
                    mVALES = gPARAMS02.ValesDespensaCp
                End If

                ' Monthly accumulated DVIG and DVAC days come from the annual collection and are
                ' added to this period's incidence days when the amount is computed.
                Dim mDIASVACA As Double = (mANUALES.Item("DVIG").AcumuladoMensual _
                                                          + mANUALES.Item("DVAC").AcumuladoMensual)
                ' Outside month-end periods mMONTO stays 0. Then 45, 49 and EX49 end at 0 and
                ' nothing is added to PSGR.
                If mPERIODO.IsMesFin Then   'y/o es periodo de finiquito
                    ' The per-day amount is the salary times the rate, limited to 40% of mSB.
                    ' Example with mSB 100, rate 0.1 and 30 days: a salary of 500 gives 50 > 40,
                    ' so the amount is 40 × 30 = 1200. A salary of 300 gives 30 ≤ 40, so the
                    ' amount is 300 × 30 × 0.1 = 900.
                    If mTRABAJADOR.SueldoDiario * mVALES > mSB * 0.4 Then
                        mMONTO = mSB * 0.4 * (mINCIDENCIA + mDIASVACA)
                    Else
                        mMONTO = mTRABAJADOR.SueldoDiario * (mINCIDENCIA + mDIASVACA) * mVALES
                    End If
                End If
                ' The ceiling is the monthly minimum. With a daily base of 100, an amount of 3500
                ' is cut to 3000.
                If mMONTO > mMINLEY Then mMONTO = mMINLEY

                ' mANUAL is the smaller of the amount and the exemption still available. For
                ' example, 1200 against 1800 gives 1200, and 1200 against 1000 gives 1000.
                If mMONTO > mEXENTOMES Then mANUAL = mEXENTOMES Else mANUAL = mMONTO
                ' Only workers whose trimmed branch key starts with "21" also get PVAL set to the
                ' amount.
                If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "21" Then
                    oCONCEPTOS.Item("45").Total = mMONTO
                    oCONCEPTOS.Item("PVAL").Total = mMONTO
                Else
                    oCONCEPTOS.Item("45").Total = 0
                End If
            End If

            ' These writes run on both the captured and the computed path. PSGR is incremented
            ' rather than assigned, so it gets the non-exempt remainder. For example, mMONTO 1200
            ' and mANUAL 1000 add 200, and running this method twice in one calculation adds
            ' twice.
            oCONCEPTOS.Item("45").Total = mMONTO
            oCONCEPTOS.Item("49").Total = mANUAL
            oCONCEPTOS.Item("49").Exento = mANUAL
            oCONCEPTOS.Item("EX49").Total = mANUAL
            oCONCEPTOS.Item("PSGR").Total += (oCONCEPTOS.Item("45").Total - oCONCEPTOS.Item("49").Exento)
        Catch ex As Exception
            ' The worker key is included so the failing worker can be identified.
            MessageBox.Show("c_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the total of every listed perception concept into 49's existing total instead of
        ' replacing it, then copies the result to EX49. Because c_45 assigns 49 directly, the
        ' final value depends on which of the two methods runs last.
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oCONCEPTO As CLS_CONCEPTO
            Dim strBuscar As String

            ' Only perception concepts ("P") with a non-zero total are added. The key is searched
            ' as a whole entry between commas, so every key in ConceptosPrevisionSocial must be
            ' followed by a comma, the last one included.
            For Each oCONCEPTO In mCONCEPTOS
                ' Wrapping both the key and the space-stripped list in commas makes a key match
                ' only as a whole entry. For example, the list "45, 47," becomes ",45,47,", so
                ' ",47," is found and ",4," is not.
                strBuscar = "," & oCONCEPTO.Clave.Trim() & ","

                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), strBuscar) And oCONCEPTO.TipoConcepto.Trim() = "P" And oCONCEPTO.Total <> 0 Then
                    oCONCEPTOS.Item("49").Total += oCONCEPTO.Total
                End If
            Next
            '**********************************************************
            '13 OCTUBRE 2012
            oCONCEPTOS.Item("EX49").Total = oCONCEPTOS.Item("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PIMTP_Prov_Imss_Trab_Pat(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' A captured entry takes the first non-zero of Cap1, Cap2 and Cap3, or 0 when all three
        ' are zero. An entry that is not captured keeps whatever total it already had.
        Try
            With mCONCEPTOS.Item("PIMTP")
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
            MessageBox.Show("c_PIMTP_Prov_Imss_Trab_Pat : " & ex.Message)
        End Try
    End Function

    Public Function c_PIMTPC_Prov_Imss_Trab_Pat_cyv(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Same capture rule as PIMTP, applied to PIMTPC. A non-captured total is left unchanged.
        Try
            With mCONCEPTOS.Item("PIMTPC")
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
            MessageBox.Show("c_PIMTPC_Prov_Imss_Trab_Pat_cyv : " & ex.Message)
        End Try
    End Function

    Public Function c_DVAC_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' When DVAC is not captured, the worker's vacation days are used, with negative values
        ' replaced by 0.
        Try
            With mCONCEPTOS.Item("DVAC")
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
                    .Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' A captured DPXP uses Cap1 only, ignoring Cap2 and Cap3. Otherwise one day is counted for
        ' each row of type PP in the absences table that matches the worker key inside the date
        ' window.
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim intDIAS As Integer = 0
            Dim strBuscar As String
            Dim dtfechaInicial As Date
            Dim dtFechaFinal As Date
            If oCONCEPTOS.Item("DPXP").Capturado Then
                oCONCEPTOS.Item("DPXP").Total = oCONCEPTOS.Item("DPXP").Cap1
            Else
                ' A TipoCorteAusentismo of "A" uses the period's cut-off dates as the window, and
                ' any other value uses the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then 'Si la nomina se genera por medio de agenda
                    dtfechaInicial = oPERIODO.FechaCorteInicial
                    dtFechaFinal = oPERIODO.FechaCorteFinal
                Else
                    dtfechaInicial = oPERIODO.FechaInicial
                    dtFechaFinal = oPERIODO.FechaFinal
                End If

                ' A last movement inside the window moves the window start to that date, so
                ' earlier rows are not counted. For example, with a window of the 1st to the 15th
                ' and a movement on the 10th, rows from the 10th to the 15th are counted.
                If oTRABAJADOR.FechaUltimoMov >= dtfechaInicial And oTRABAJADOR.FechaUltimoMov <= dtFechaFinal Then
                    dtfechaInicial = oTRABAJADOR.FechaUltimoMov
                End If
                strBuscar = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" _
                                    & Format(dtfechaInicial, "dd/MM/yyyy") & "' and fha194<='" _
                                    & Format(dtFechaFinal, "dd/MM/yyyy") _
                                    & "') and (tipo ='PP')"
                intDIAS = MOD_TABLAS.gdtAUSENTISMOSc.Select(strBuscar).Length
                ' The count is written to both Cap1 and Total. Capturado is left unchanged.
                oCONCEPTOS.Item("DPXP").Cap1 = intDIAS
                oCONCEPTOS.Item("DPXP").Total = intDIAS
            End If


        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Function c_DPEND_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Same capture rule as the other day concepts. A DPEND that is not captured keeps its
        ' current total.
        Try
            With mCONCEPTOS.Item("DPEND")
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
            MessageBox.Show("c_DPEND_DiasPendientes : " & ex.Message)
        End Try
    End Function

    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' When DVIG is not captured, it is the worked days minus the DVAC and DPXP totals, so
        ' those two must be computed first. For example, 15 − (3 + 1) = 11. DICG later lowers this
        ' value again.
        Try
            With mCONCEPTOS.Item("DVIG")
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

                    .Total = mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajados : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DAUS_DiasAusentismo(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' The last movement date is tested against the period's own dates, but the window uses the
        ' cut-off dates. The start is the last movement date when it falls in the period,
        ' otherwise FechaCorteInicial, and the end is always FechaCorteFinal. Rows of types F, S,
        ' O and R in gdtFALTAS are counted.
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim intDIAS As Integer = 0
            Dim strBuscar As String
            Dim dtfechaInicial As Date

            If oTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial _
                        And oTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                dtfechaInicial = oTRABAJADOR.FechaUltimoMov
            Else
                dtfechaInicial = oPERIODO.FechaCorteInicial
            End If
            'objeto(cve146) llave(fha194) dia(va011) dob(90*4)
            strBuscar = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" _
                                & Format(dtfechaInicial, "dd/MM/yyyy") & "' and fha194<='" _
                                & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") _
                                & "') and (tipo in ('F','S','O','R'))"
            intDIAS = MOD_TABLAS.gdtFALTAS.Select(strBuscar).Length
            ' Absence days are stored as a negative count. For example, two matching rows give -2.
            oCONCEPTOS.Item("DAUS").Total = intDIAS * -1

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismo: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIPE_DiasPermisoSinGoce(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same window as DAUS but counts rows of type P in gdtFALTAS, and stores the
        ' result as a negative count.
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim intDIAS As Integer = 0
            Dim strBuscar As String
            Dim dtfechaInicial As Date
            If oTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial _
                        And oTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                dtfechaInicial = oTRABAJADOR.FechaUltimoMov
            Else
                dtfechaInicial = oPERIODO.FechaCorteInicial
            End If
            strBuscar = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" _
                                & Format(dtfechaInicial, "dd/MM/yyyy") & "' and fha194<='" _
                                & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") _
                                & "') and (tipo ='P')"
            intDIAS = MOD_TABLAS.gdtFALTAS.Select(strBuscar).Length
            oCONCEPTOS.Item("DIPE").Total = intDIAS * -1

        Catch ex As Exception
            MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DICG_DiasPermisoConGoce(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the same window as DAUS but counts rows of type C in gdtAUSENTISMOSc. The count is
        ' stored as a positive total and taken off DVIG, so DVIG must already be set, and each
        ' extra run takes the days off again.
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim intDIAS As Integer = 0
            Dim strBuscar As String
            Dim dtfechaInicial As Date
            If oTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial _
                        And oTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                dtfechaInicial = oTRABAJADOR.FechaUltimoMov
            Else
                dtfechaInicial = oPERIODO.FechaCorteInicial
            End If
            strBuscar = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and (fha194>='" _
                                & Format(dtfechaInicial, "dd/MM/yyyy") & "' and fha194<='" _
                                & Format(oPERIODO.FechaCorteFinal, "dd/MM/yyyy") _
                                & "') and (tipo ='C')"
            intDIAS = MOD_TABLAS.gdtAUSENTISMOSc.Select(strBuscar).Length
            ' Example: with DVIG at 11 and 2 matching rows, DICG becomes 2 and DVIG becomes 9.
            ' With DVIG at 1, it ends at 0.
            oCONCEPTOS.Item("DICG").Total = intDIAS
            'EN EL CONCEPTO CODIFICADO PARA DIAS VIGENTES hay que restar los dias que se les abona permiso con goce 
            'porque el concepto original los suma 
            oCONCEPTOS.Item("DVIG").Total -= intDIAS
            'ahora bien....es posible que ellos envien a capturar los ps con goce como caso especial
            'por eso los restamos tambien a los dias vigentes.....porque estos ya vendrian descontados 
            'en la informacion del reloj checador....asi es que, nada mas para que no quede negativo 
            'hacemos esta valicion...
            If oCONCEPTOS.Item("DVIG").Total < 0 Then oCONCEPTOS.Item("DVIG").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DICG_DiasPermisoConGoce: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When DDESC is not captured, the worker's rest days are used. On either path, Exento and
        ' Gravado are reset to 0.
        Try
            With mCONCEPTOS.Item("DDESC")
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
                    .Total = mTRABAJADOR.DiasDescanso
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDescanso : " & ex.Message)
        End Try
    End Function


    Public Function c_DINC_DiasIncapacidadGeneral(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' When DINCAP is not captured, rows in gdtINCAPACIDADES for the untrimmed worker key with
        ' classification E are counted, with no date condition. DINCAP gets the negative count and
        ' DINCS gets the count capped at 3. For example, 5 rows give DINCAP -5 and DINCS 3.
        Try
            With mCONCEPTOS.Item("DINCAP")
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
                    Dim vRENGLONES() As DataRow
                    'objeto(cve146) llave(fha194) dia(va011) dob(90*4)
                    vRENGLONES = MOD_TABLAS.gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" _
                                                    & mTRABAJADOR.Clave & "' and clasificacion='E'")
                    Dim ilength As Integer
                    Dim intIncap As Integer
                    If vRENGLONES IsNot Nothing Then
                        ilength = vRENGLONES.Length()
                        intIncap = vRENGLONES.Length()
                        If intIncap > 3 Then intIncap = 3
                        .Total = ilength * -1
                        mCONCEPTOS.Item("DINCS").Total = intIncap
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " & ex.Message)
        End Try
    End Function

    Public Function c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Same lookup as DINCAP with classification M. DIASM gets the negative row count, which is
        ' 0 when ilength stays unset.
        Try
            With mCONCEPTOS.Item("DIASM")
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

                    Dim vRENGLONES() As DataRow
                    'objeto(cve146) llave(fha194) dia(va011) dob(90*4)
                    vRENGLONES = MOD_TABLAS.gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" _
                                                    & mTRABAJADOR.Clave & "' and clasificacion='M'")
                    Dim ilength As Integer
                    If vRENGLONES IsNot Nothing Then
                        ilength = vRENGLONES.Length()
                    End If

                    .Total = ilength * -1
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & ex.Message)
        End Try

    End Function
    Public Function c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Same lookup with classification T. DIAST gets the negative row count, and Exento and
        ' Gravado are reset to 0 on both paths.
        Try
            With mCONCEPTOS.Item("DIAST")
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

                    Dim vRENGLONES() As DataRow
                    'objeto(cve146) llave(fha194) dia(va011) dob(90*4)
                    vRENGLONES = MOD_TABLAS.gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" _
                                                    & mTRABAJADOR.Clave & "' and clasificacion='T'")
                    Dim ilength As Integer
                    If vRENGLONES IsNot Nothing Then
                        ilength = vRENGLONES.Length()
                    End If

                    .Total = ilength * -1
                End If

                .Exento = 0
                .Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " & ex.Message)
        End Try

    End Function

End Class
