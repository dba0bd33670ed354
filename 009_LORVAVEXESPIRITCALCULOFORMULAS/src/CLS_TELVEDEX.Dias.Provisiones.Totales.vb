' Fills per-worker payroll concept totals in a shared concept collection. It covers day counts
' (SEPD, DAUS, DPE, DDESC, DINCAP), employer provisions (PIMSP, PINFP, PROAG, AGUI, PVAC, PROPV,
' SAR) and the summary totals PERC and DEDU. Every function reads and writes the Total or Cap1 of
' items looked up by code in mCONCEPTOS, so call order matters: the provisions read DAUS, DNOM,
' SEPD and other day counts that must already hold this period's values, and PERC and DEDU sum
' whatever Totals exist when they run. Rates and factors come from the global tables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION and from gPARAMS02. Each function catches its own
' exceptions and shows them in a message box, so a failure leaves its targets partly written and
' the caller is not told.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DALC.PROCNOM.Arquitectura
Imports MinetraLogic
Imports Espirit_INVERT
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.DateInterval
Imports Microsoft.VisualBasic.FirstDayOfWeek
Imports Microsoft.VisualBasic.FirstWeekOfYear
Imports LORVAVEX.ESPIRIT.COLECCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Zeroes SEPD's Cap1 and Total. Then, only when PagoVigencia is "NO" and DAUS is below 7,
    ''' turns each day-count concept (DIASF, DIASJ, DIASM, DIAST, DIASO, DIASP, DIASR, DIASS, DIASC,
    ''' DIASX) into a money amount in its paired 02x concept and rebuilds DAUS from those counts.
    ''' When the condition fails, the 02x concepts and DAUS are left as they were.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim tTRABAJADOR As CLS_TRABAJADORc
        Try
            ' The worker is copied to a variable declared outside the Try so that the Catch block
            ' can put its Clave in the error message.
            tTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim tSC As Double
                ' Factor multiplied into every day count below except DIASO, which is priced at
                ' its raw count.
                tSC = 1.16
                .Item("SEPD").Total = 0

                Dim SEPD = Nothing
                If gPARAMS02.PagoVigencia = "NO" Then
                    SEPD = .Item("DNOM").Total / 6
                Else
                    SEPD = .Item("DVIG").Total / 6
                End If
                .Item("SEPD").Cap1 = 0
                .Item("SEPD").Total = 0
                ' VB's And evaluates both operands, so the DAUS lookup runs even when PagoVigencia
                ' is not "NO". The >= 1 tests below skip counts under one day, leaving that 02x
                ' concept untouched rather than zeroed.
                If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                    Dim tVALOR As Double
                    If .Item("DIASF").Total >= 1 Then
                        tVALOR = (.Item("DIASF").Total * tSC)
                        ' The factored day count goes through CLS_TRABAJADORc.TruncaDecimalesDos
                        ' with 2 before it is priced. Example: DIASF 2 gives 2 × 1.16 = 2.32, and
                        ' with SueldoDiario 300 the Total and Gravado become -696.
                        tVALOR = CLS_TRABAJADORc.TruncaDecimalesDos(tVALOR, 2)
                        ' Cap1 keeps the raw day count, while Total and Gravado hold the money
                        ' amount stored as a negative value; Exento is forced to 0.
                        .Item("02A").Cap1 = .Item("DIASF").Total
                        .Item("02A").Total = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                        .Item("02A").Exento = 0
                        .Item("02A").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    If .Item("DIASJ").Total >= 1 Then
                        tVALOR = (.Item("DIASJ").Total * tSC)
                        tVALOR = CLS_TRABAJADORc.TruncaDecimalesDos(tVALOR, 2)
                        .Item("02L").Cap1 = .Item("DIASJ").Total
                        .Item("02L").Total = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                        .Item("02L").Exento = 0
                        .Item("02L").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If
                    If .Item("DIASM").Total >= 1 Then
                        tVALOR = (.Item("DIASM").Total * tSC)
                        tVALOR = CLS_TRABAJADORc.TruncaDecimalesDos(tVALOR, 2)
                        .Item("02C").Cap1 = .Item("DIASM").Total
                        .Item("02C").Total = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                        .Item("02C").Exento = 0
                        .Item("02C").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If
                    If .Item("DIAST").Total >= 1 Then
                        tVALOR = (.Item("DIAST").Total * tSC)
                        tVALOR = CLS_TRABAJADORc.TruncaDecimalesDos(tVALOR, 2)
                        .Item("02D").Cap1 = .Item("DIAST").Total
                        .Item("02D").Total = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                        .Item("02D").Exento = 0
                        .Item("02D").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If
                    If .Item("DIASO").Total >= 1 Then
                        ' DIASO skips both the factor and the truncation step. Example: 3 days at
                        ' SueldoDiario 300 gives -900.
                        tVALOR = (.Item("DIASO").Total)
                        .Item("02E").Cap1 = .Item("DIASO").Total
                        .Item("02E").Total = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                        .Item("02E").Exento = 0
                        .Item("02E").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If
                    If .Item("DIASP").Total >= 1 Then
                        tVALOR = (.Item("DIASP").Total * tSC)
                        tVALOR = CLS_TRABAJADORc.TruncaDecimalesDos(tVALOR, 2)
                        .Item("02F").Cap1 = .Item("DIASP").Total
                        .Item("02F").Total = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                        .Item("02F").Exento = 0
                        .Item("02F").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If
                    If .Item("DIASR").Total >= 1 Then
                        tVALOR = (.Item("DIASR").Total * tSC)
                        tVALOR = CLS_TRABAJADORc.TruncaDecimalesDos(tVALOR, 2)
                        .Item("02G").Cap1 = .Item("DIASR").Total
                        .Item("02G").Total = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                        .Item("02G").Exento = 0
                        .Item("02G").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If
                    If .Item("DIASS").Total >= 1 Then
                        tVALOR = (.Item("DIASS").Total * tSC)
                        tVALOR = CLS_TRABAJADORc.TruncaDecimalesDos(tVALOR, 2)
                        .Item("02H").Cap1 = .Item("DIASS").Total
                        .Item("02H").Total = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                        .Item("02H").Exento = 0
                        .Item("02H").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If
                    If .Item("DIASC").Total >= 1 Then
                        tVALOR = (.Item("DIASC").Total * tSC)
                        tVALOR = CLS_TRABAJADORc.TruncaDecimalesDos(tVALOR, 2)
                        .Item("02I").Cap1 = .Item("DIASC").Total
                        .Item("02I").Total = (tVALOR * mTRABAJADOR.SueldoDiario)
                        .Item("02I").Exento = 0
                        .Item("02I").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If
                    If .Item("DIASX").Total >= 1 Then
                        tVALOR = (.Item("DIASX").Total * tSC)
                        tVALOR = CLS_TRABAJADORc.TruncaDecimalesDos(tVALOR, 2)
                        .Item("02J").Cap1 = .Item("DIASX").Total
                        .Item("02J").Total = (tVALOR * mTRABAJADOR.SueldoDiario)
                        .Item("02J").Exento = 0
                        .Item("02J").Gravado = (tVALOR * mTRABAJADOR.SueldoDiario) * -1
                    End If
                    ' Repeats the outer test, and DAUS has not changed since that test, so this
                    ' block runs whenever the outer one does.
                    If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                        ' DAUS becomes the sum of nine counts, including DINCAP but not DIASC or
                        ' DIASX. Example: DIASF 1, DINCAP 2 and the rest 0 give DAUS 3. The
                        ' provision functions read DAUS, so they see this value only if they run
                        ' after this function.
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & tTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value wins: if Cap1 is nonzero or the Capturado flag is set, Cap1 becomes the
    ''' Total. Because of the flag, a deliberately captured 0 is honoured. Otherwise the worker's
    ''' DiasAusentismo is used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim tTRABAJADOR As CLS_TRABAJADORc
            tTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = tTRABAJADOR.DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose fecha_ausentismo falls inside the
    ''' period, bounds included, and stores that count in DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim tTRABAJADOR As CLS_TRABAJADORc
            tTRABAJADOR = mTRABAJADOR
            Dim tCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            tCONCEPTOS = mCONCEPTOS
            Dim tPeriodo As CLS_PERIODO
            tPeriodo = mPERIODO

            MessageBox.Show("FechaInicial : " & tPeriodo.FechaInicial & "   FechaFinal : " & tPeriodo.FechaFinal)

            ' When the worker has no absence table, tNumAusent keeps its Integer default of 0, and
            ' DPE is set to 0.
            Dim dtAusentismos As DataTable = tTRABAJADOR.GetAusentismos
            Dim tExpresion As String
            Dim tNumAusent As Integer
            If Not (dtAusentismos Is Nothing) Then
                ' DataTable filter expressions read dates between # signs in MM/dd/yyyy order, so
                ' the period bounds are formatted that way regardless of the machine's culture.
                tExpresion = "(fecha_ausentismo>=#" & Strings.Format(tPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" _
                & Strings.Format(tPeriodo.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                Dim tFilas() As DataRow
                tFilas = dtAusentismos.Select(tExpresion)
                ' Each matching row counts as one day, so two 'PE' rows with the same date add 2.
                tNumAusent = tFilas.Length
            End If

            MessageBox.Show("FechaInicial : " & tPeriodo.FechaInicial & "   FechaFinal : " & tPeriodo.FechaFinal & "  total: " & tNumAusent)

            tCONCEPTOS.Item("DPE").Total = tNumAusent
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso straight into DDESC. Unlike DAUS and DINCAP, a captured
    ''' Cap1 value has no effect here.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Applies the same capture rule as c_DAUS_DiasAusentismos: a nonzero Cap1 or the Capturado
    ''' flag makes Cap1 the Total; otherwise the worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds PIMSP from eight parts, each computed as a daily amount × a net day count × a
    ''' percentage rate. Let D be DNOM + SEPD + DVAC + DPEND + DIASC + DIASZ. The first four parts
    ''' use D minus DFALTA; the risk, IV, nursery and CV parts use D minus (DAUS + DFALTA). The IV
    ''' and CV parts are also stored on their own in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                Dim tSINTEGRADO As Double
                ' The base daily amount is UMA_Diario when PIMSP's AplicaUma is "SI" and
                ' SalarioMinimoDf otherwise. The thresholds below are 3 and 25 times this base.
                tSINTEGRADO = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim t25 As Double
                t25 = tSINTEGRADO * 25

                Dim t3 As Double
                t3 = tSINTEGRADO * 3

                Dim tV() As DataRow
                Dim mRenglon As DataRow
                ' Takes the newest rate row dated on or before the period's final date.
                tV = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                ' Assigning Nothing to a Double yields 0, so every rate stays 0 when no dbPORCIMSS
                ' row is dated on or before the period end.
                Dim tCFP As Double = Nothing  'Cuotas fijas patronales
                Dim tCPP As Double = Nothing  'Cuotas  patronales Excedentes
                Dim tPDP As Double = Nothing  'prestaciones Dinero 
                Dim tCRPP As Double = Nothing 'Gastos en especie Patronal
                Dim tIVP As Double = Nothing  'Invalidez y VIda Patronal
                Dim tGUARD As Double = Nothing 'Guarderias
                Dim tIVST As Double = Nothing
                Dim tRetiro As Double = Nothing
                Dim tCVP As Double = Nothing
                Dim tAPINF As Double = Nothing

                If tV.Length > 0 Then
                    mRenglon = tV(0)
                    ' cfp through ivst are converted without a DBNull check, so a null in any of
                    ' them throws and is caught below, leaving PIMSP, PROIV and PROCV unchanged.
                    ' retiro, cvp and APINF fall back to 0 when null.
                    tCFP = mRenglon("cfp")
                    tCPP = mRenglon("cpp")
                    tPDP = mRenglon("pdp")
                    tCRPP = mRenglon("crpp")
                    tIVP = mRenglon("ivp")
                    tGUARD = mRenglon("guard")
                    tIVST = mRenglon("ivst")
                    tRetiro = IIf(IsDBNull(mRenglon("retiro")), 0, mRenglon("retiro"))
                    tCVP = IIf(IsDBNull(mRenglon("cvp")), 0, mRenglon("cvp"))
                    tAPINF = IIf(IsDBNull(mRenglon("APINF")), 0, mRenglon("APINF"))
                End If

                'total provision de la empresa por concepto de cuotas 
                Dim tAPREM As Double

                ' These two are Integer while the other day counts are Double, so any fractional
                ' DAUS or DFALTA value is rounded when assigned.
                Dim tDAUS, tDFALTA As Integer

                Dim tDNOM, tSEPD, tDVAC, tDPEND, tDIASC, tDIASZ As Double
                tDAUS = .Item("DAUS").Total
                ' DFALTA is the sum of DINCAP, DIASM and DIAST.
                tDFALTA = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                tDNOM = .Item("DNOM").Total
                tSEPD = .Item("SEPD").Total
                tDVAC = .Item("DVAC").Total
                tDPEND = .Item("DPEND").Total
                tDIASC = .Item("DIASC").Total
                tDIASZ = .Item("DIASZ").Total

                Dim tRT As Double
                Dim mFilas As DataRow()
                ' Single quotes in the worker's key are doubled so the key stays a valid string
                ' literal in the Select filter. The first matching row's RIESGO_TRABAJO is the
                ' risk rate; with no row the rate is 0.
                mFilas = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
                If mFilas.Length > 0 Then
                    Dim mRen As DataRow
                    mRen = mFilas(0)
                    tRT = mRen.Item("RIESGO_TRABAJO")
                Else
                    tRT = 0
                End If

                'Aportaciones PATRONALES 
                'Cuota fija patronal

                tAPREM = tSINTEGRADO * ((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDFALTA)) * (tCFP / 100)
                Dim tAPPEM As Double
                ' The fixed-quota part above charges the base daily amount, not the worker's
                ' salary. The excess part charges only the salary above 3× base. Example: base
                ' 100, SueldoIntegrado 450, net days 15, cpp 1.1 gives (450 - 300) × 15 × 0.011 =
                ' 24.75. At or below 3× base this part is 0.
                If mTRABAJADOR.SueldoIntegrado > t3 Then
                    tAPPEM = (mTRABAJADOR.SueldoIntegrado - t3) * ((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDFALTA)) * (tCPP / 100)

                Else
                    tAPPEM = 0
                End If

                Dim tDPP_ As Double
                tDPP_ = (mTRABAJADOR.SueldoIntegrado) * ((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDFALTA)) * (tPDP / 100)
                'Gasto en especie patronal
                Dim tGEP_ As Double
                tGEP_ = (mTRABAJADOR.SueldoIntegrado) * (((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDFALTA)) * (tCRPP / 100))
                'RT
                Dim tART As Double
                ' The risk part uses the rate from gdtREgPATRONALES rather than dbPORCIMSS, so it
                ' is still computed when no dbPORCIMSS row was found.
                tART = (mTRABAJADOR.SueldoIntegrado) * (((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDAUS + tDFALTA)) * (tRT / 100))


                'Invalidez y Vida Patronal
                Dim tIVP_ As Double
                ' From 25× base upward, the salary in this part is replaced by base × the row's
                ' ivst value. Below 25× base, the actual SueldoIntegrado is used.
                If mTRABAJADOR.SueldoIntegrado >= t25 Then
                    tIVP_ = tSINTEGRADO * tIVST * (((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDAUS + tDFALTA)) * (tIVP / 100))
                Else
                    tIVP_ = (mTRABAJADOR.SueldoIntegrado) * (((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDAUS + tDFALTA)) * (tIVP / 100))
                End If

                'GUARDERIAS
                Dim tGUARD_ As Double
                tGUARD_ = (mTRABAJADOR.SueldoIntegrado) * (((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDAUS + tDFALTA)) * (tGUARD / 100))

                'cuota voluntaria
                Dim tCuotaV As Double

                ' The CV part switches at the same 25× threshold and uses the same base × ivst
                ' replacement as the IV part.
                If mTRABAJADOR.SueldoIntegrado >= t25 Then
                    tCuotaV = tSINTEGRADO * tIVST * (((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDAUS + tDFALTA)) * (tCVP / 100))
                Else
                    tCuotaV = mTRABAJADOR.SueldoIntegrado * (((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDAUS + tDFALTA)) * (tCVP / 100))
                End If

                ' PROIV and PROCV are written before PIMSP. If an exception happens earlier, none
                ' of the three is written.
                .Item("PROIV").Total = tIVP_
                .Item("PROCV").Total = tCuotaV
                .Item("PIMSP").Total = tAPREM + tAPPEM + tDPP_ + tGEP_ + tART + tIVP_ + tGUARD_ + tCuotaV
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' PINFP = SueldoIntegrado × (D - DAUS) × 0.05, where D is DNOM + SEPD + DVAC + DPEND + DIASC +
    ''' DIASZ. Example: SueldoIntegrado 400, D 15, DAUS 1 gives 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim tDAUS As Integer

                Dim tDNOM, tSEPD, tDVAC, tDPEND, tDIASC, tDIASZ As Double
                tDAUS = .Item("DAUS").Total
                tDNOM = .Item("DNOM").Total
                tSEPD = .Item("SEPD").Total
                tDVAC = .Item("DVAC").Total
                tDPEND = .Item("DPEND").Total
                tDIASC = .Item("DIASC").Total
                tDIASZ = .Item("DIASZ").Total

                .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * ((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDAUS)) * (0.05)
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seniority is the number of full years served plus one. A hire in the last month with a
    ''' period ending in the next year's first month gives 1.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim tANTIG As Integer
                ' The seniority and the worker's trimmed TipoTrabajador select a
                ' dbTIPOSINTEGRACION row; antiguedad is compared as a quoted string.
                tANTIG = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFilas As DataRow()
                mFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & tANTIG & "'")

                Dim tAux As Double
                If mFilas.Length > 0 Then
                    Dim mRen As DataRow
                    mRen = mFilas(0)
                    Dim tDIASAGUI As Integer
                    tDIASAGUI = mRen.Item("dias_aguinaldo")
                    ' The division by 365 is floating-point because VB's / operator returns a
                    ' Double. Example: 15 dias_aguinaldo, DNOM + DPEND + SEPD of 15 and
                    ' SueldoDiario 300 give 15 / 365 × 15 × 300 ≈ 184.93.
                    tAux = ((tDIASAGUI / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * (mTRABAJADOR.SueldoDiario))

                End If
                ' With no matching factor row, tAux keeps its default of 0, so PROAG is reset to 0
                ' rather than left unchanged.
                .Item("PROAG").Total = tAux
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_ but writes the result to
    ''' AGUI. A missing factor row likewise sets AGUI to 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim tANTIG As Integer
                tANTIG = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFilas As DataRow()
                mFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & tANTIG & "'")

                Dim tAux As Double
                If mFilas.Length > 0 Then
                    Dim mRen As DataRow
                    mRen = mFilas(0)
                    Dim tDIASAGUI As Integer
                    tDIASAGUI = mRen.Item("dias_aguinaldo")
                    tAux = ((tDIASAGUI / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * (mTRABAJADOR.SueldoDiario))

                End If
                .Item("AGUI").Total = tAux
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same lookup as the aguinaldo provision but the row's dias_vacaciones column.
    ''' Example: 12 days, 15 counted days and SueldoDiario 300 give 12 / 365 × 15 × 300 ≈ 147.95;
    ''' with no row PVAC becomes 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim tANTIG As Integer
                tANTIG = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFilas As DataRow()
                mFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & tANTIG & "'")

                Dim tAux As Double
                If mFilas.Length > 0 Then
                    Dim mRen As DataRow
                    mRen = mFilas(0)
                    Dim tDIASVAC As Integer
                    tDIASVAC = mRen.Item("dias_vacaciones")
                    tAux = ((tDIASVAC / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * (mTRABAJADOR.SueldoDiario))

                End If
                .Item("PVAC").Total = tAux
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Multiplies the vacation provision by the row's porcentaje_prima / 100. Example: continuing
    ''' the 147.95 case with 25 gives about 36.99. With no matching row, PROPV becomes 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim tANTIG As Integer
                tANTIG = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim mFilas As DataRow()
                mFilas = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & tANTIG & "'")

                Dim tAux As Double
                If mFilas.Length > 0 Then
                    Dim mRen As DataRow
                    mRen = mFilas(0)
                    Dim tDIASVAC As Integer, tPRIMVAC As Double
                    tDIASVAC = mRen.Item("dias_vacaciones")
                    tPRIMVAC = mRen.Item("porcentaje_prima")
                    tAux = ((tDIASVAC / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * (mTRABAJADOR.SueldoDiario) * (tPRIMVAC / 100))

                End If
                .Item("PROPV").Total = tAux
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Computes SAR with the same net-day formula as PINFP but a rate of 0.02. Example:
    ''' SueldoIntegrado 400 and 14 net days give 400 × 14 × 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim tDAUS As Integer

                tDAUS = .Item("DAUS").Total


                Dim tDNOM, tSEPD, tDVAC, tDPEND, tDIASC, tDIASZ As Double

                tDNOM = .Item("DNOM").Total
                tSEPD = .Item("SEPD").Total
                tDVAC = .Item("DVAC").Total
                tDPEND = .Item("DPEND").Total
                tDIASC = .Item("DIASC").Total
                tDIASZ = .Item("DIASZ").Total

                .Item("SAR").Total = (mTRABAJADOR.SueldoIntegrado) * ((tDNOM + tSEPD + tDVAC + tDPEND + tDIASC + tDIASZ) - (tDAUS)) * (0.02)
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Resets PERC and NOGR, then makes one pass over every concept in the collection. It should
    ''' run after all other percepciones have their Totals for the period.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim tCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each tCONCEPTO In mCONCEPTOS
                ' PERC sums only type "P" concepts that have Totaliza set. NOGR sums type "P"
                ' concepts whose ClaseCon is "AJUSTE", whether or not Totaliza is set, so an
                ' adjustment can count in both totals.
                If tCONCEPTO.TipoConcepto.Trim = "P" And tCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += tCONCEPTO.Total
                End If
                'NO GRAVADO DEL TOTAL DE PERCEPCIONES
                If tCONCEPTO.TipoConcepto.Trim = "P" And tCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += tCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Resets DEDU, then adds the Total of each type "D" concept that has Totaliza set. Like PERC,
    ''' it only reflects concepts already computed when it runs.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim tCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each tCONCEPTO In mCONCEPTOS
                If tCONCEPTO.TipoConcepto.Trim = "D" And tCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += tCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function


End Class
