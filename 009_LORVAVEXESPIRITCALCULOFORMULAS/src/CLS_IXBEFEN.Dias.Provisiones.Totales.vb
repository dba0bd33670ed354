' Payroll formula routines for one worker and one period, each writing the Total of one or more
' concepts in the shared concept collection, looked up by code. The routines pass results to each
' other only through that collection, so call order matters. DINCAP feeds DAUS. c_SEPD_SeptimoDia
' then rewrites the day concepts, DDESC and DAUS. The provisions read DAUS, DINCAP, DNOM and
' DPEND, and PERC and DEDU must be final before CHEQ. Rates and factors come from shared tables
' (dbPORCIMSS, gdtREgPATRONALES, dbTIPOSINTEGRACION) and from gPARAMS02. Every routine catches its
' own exceptions and shows them in a message box, so totals written before a failure keep their
' values.
Imports System

Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports Procesos.ClasesGenericas.MATRIZ
Imports Procesos.ClasesGenericas
Imports Procesos.NucleoBase


Imports LORVAVEX.ESPIRIT.PRESENTACION.Controles


Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes SEPD from nominal or vigencia days. For S-category periods without vigencia pay and
    ''' under seven absence days, it also scales each absence-day concept by dJornadaParcial, books
    ''' it as an amount on its paired 02x concept and rebuilds DAUS. DIAS*, DDESC and DAUS are
    ''' changed in place, so this must run after they are loaded and before anything that reads
    ''' them; a second run scales them again.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim dPeriodo As CLS_PERIODO = mPERIODO
                Dim dConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mTotalSeptimo As Object
                Dim dJornadaParcial As Double = 1.16666

                ' SEPD is zeroed first, so periods whose category does not start with S end with 0
                ' instead of an earlier value.
                dConceptos("SEPD").Total = 0
                ' Only the first character of Categoria is tested, so any category beginning with
                ' S qualifies.
                If Mid(dPeriodo.Categoria, 1, 1) = "S" Then
                    ' PagoVigencia picks the base: exactly "NO" divides DNOM, and any other value
                    ' divides DVIG. With DNOM 6 the seventh day comes to 1; with 12 it is 2.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mTotalSeptimo = dConceptos("DNOM").Total / 6
                    Else
                        mTotalSeptimo = dConceptos("DVIG").Total / 6
                    End If

                    dConceptos("SEPD").Cap1 = mTotalSeptimo
                    dConceptos("SEPD").Total = mTotalSeptimo
                    ' Both tests read DAUS as it stood on entry, before the sum at the end of this
                    ' block replaces it. With DAUS at 7 or more, or PagoVigencia other than NO,
                    ' the day concepts, DDESC and DAUS are left untouched.
                    If gPARAMS02.PagoVigencia = "NO" And dConceptos("DAUS").Total < 7 Then
                        Dim mTotalIncapacidad As Double
                        ' Each block below follows one pattern for one day concept. A count of at
                        ' least 1 is multiplied by dJornadaParcial, passed through
                        ' TruncaDecimalesDos with 2, and stored as Cap1 of the paired 02x concept.
                        ' It is charged at SueldoDiario with Exento 0, and the scaled count is
                        ' written back over the source day concept. Counts below 1, fractions
                        ' included, leave both concepts unchanged.
                        If dConceptos("DIASF").Total >= 1 Then
                            ' For 3 days the product is 3 * 1.16666 = 3.49998 before the
                            ' two-decimal step.
                            mTotalIncapacidad = dConceptos("DIASF").Total * dJornadaParcial
                            mTotalIncapacidad = CLS_TRABAJADORc.TruncaDecimalesDos(mTotalIncapacidad, 2)
                            dConceptos("02A").Cap1 = mTotalIncapacidad
                            ' With 3.49 days and SueldoDiario 200 the charge is 3.49 * 200 * -1 =
                            ' -698, all of it in Gravado.
                            dConceptos("02A").Total = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("02A").Exento = 0
                            dConceptos("02A").Gravado = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            ' The DAUS sum at the end reads this overwritten, scaled count.
                            dConceptos("DIASF").Total = mTotalIncapacidad
                        End If
                        If dConceptos("DIASJ").Total >= 1 Then
                            mTotalIncapacidad = dConceptos("DIASJ").Total * dJornadaParcial
                            mTotalIncapacidad = CLS_TRABAJADORc.TruncaDecimalesDos(mTotalIncapacidad, 2)
                            dConceptos("02L").Cap1 = mTotalIncapacidad
                            dConceptos("02L").Total = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("02L").Exento = 0
                            dConceptos("02L").Gravado = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("DIASJ").Total = mTotalIncapacidad
                        End If
                        If dConceptos("DIASO").Total >= 1 Then
                            mTotalIncapacidad = dConceptos("DIASO").Total * dJornadaParcial
                            mTotalIncapacidad = CLS_TRABAJADORc.TruncaDecimalesDos(mTotalIncapacidad, 2)
                            dConceptos("02E").Cap1 = mTotalIncapacidad
                            dConceptos("02E").Total = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("02E").Exento = 0
                            dConceptos("02E").Gravado = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("DIASO").Total = mTotalIncapacidad
                        End If
                        If dConceptos("DIASP").Total >= 1 Then
                            mTotalIncapacidad = dConceptos("DIASP").Total * dJornadaParcial
                            mTotalIncapacidad = CLS_TRABAJADORc.TruncaDecimalesDos(mTotalIncapacidad, 2)
                            dConceptos("02F").Cap1 = mTotalIncapacidad
                            dConceptos("02F").Total = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("02F").Exento = 0
                            dConceptos("02F").Gravado = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("DIASP").Total = mTotalIncapacidad
                        End If
                        If dConceptos("DIASR").Total >= 1 Then
                            mTotalIncapacidad = dConceptos("DIASR").Total * dJornadaParcial
                            mTotalIncapacidad = CLS_TRABAJADORc.TruncaDecimalesDos(mTotalIncapacidad, 2)

                            dConceptos("02G").Cap1 = mTotalIncapacidad
                            dConceptos("02G").Total = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("02G").Exento = 0
                            dConceptos("02G").Gravado = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("DIASR").Total = mTotalIncapacidad
                        End If
                        If dConceptos("DIASS").Total >= 1 Then
                            mTotalIncapacidad = dConceptos("DIASS").Total * dJornadaParcial
                            mTotalIncapacidad = CLS_TRABAJADORc.TruncaDecimalesDos(mTotalIncapacidad, 2)
                            dConceptos("02H").Cap1 = mTotalIncapacidad
                            dConceptos("02H").Total = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("02H").Exento = 0
                            dConceptos("02H").Gravado = mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1
                            dConceptos("DIASS").Total = mTotalIncapacidad
                        End If
                        ' DIASC is scaled and booked against 02I like the others, but it is not
                        ' part of the DAUS sum below.
                        If dConceptos("DIASC").Total >= 1 Then
                            mTotalIncapacidad = dConceptos("DIASC").Total * dJornadaParcial
                            mTotalIncapacidad = CLS_TRABAJADORc.TruncaDecimalesDos(mTotalIncapacidad, 2)
                            dConceptos("02I").Cap1 = mTotalIncapacidad
                            dConceptos("02I").Total = mTotalIncapacidad * mTRABAJADOR.SueldoDiario
                            dConceptos("02I").Exento = 0
                            dConceptos("02I").Gravado = (mTotalIncapacidad * mTRABAJADOR.SueldoDiario * -1)
                            dConceptos("DIASC").Total = mTotalIncapacidad
                        End If
                        Dim dDias = dConceptos("DIASX").Total
                        ' DDESC is scaled by the same factor when it is at least 1 and set to 0
                        ' otherwise, so a value under 1 is dropped. 2 rest days become 2.33332,
                        ' with no two-decimal step.
                        dConceptos("DDESC").Total = IIf(dConceptos("DDESC").Total >= 1, dConceptos("DDESC").Total * dJornadaParcial, 0)
                        ' DAUS becomes the sum of six scaled counts, so later readers such as the
                        ' provisions see fractional days.
                        dConceptos("DAUS").Total = dConceptos("DIASF").Total + dConceptos("DIASO").Total + dConceptos("DIASP").Total + dConceptos("DIASR").Total + dConceptos("DIASS").Total + dConceptos("DIASJ").Total
                    End If
                End If
            End With
        Catch ex As Exception
            ' The message names the worker's Clave.
            MessageBox.Show("c_SEPD_SeptimoDia (" + mTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAUS takes the captured Cap1 when it is non-zero or flagged Capturado. Otherwise it adds the
    ''' worker's DiasAusentismo to the current DINCAP total, so c_DINCAP_DiasIncapacidad has to run
    ''' first for incapacity days to be included.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                         , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The Capturado flag lets an explicit capture of 0 override the computed
                    ' value.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo + mCONCEPTOS("DINCAP").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's PE-type absence rows dated within the period, both ends included, and
    ''' stores the count in DPE. Each call opens two modal message boxes with the period bounds, and
    ''' the run pauses until they are dismissed.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        MessageBox.Show("FechaInicial : " & mPERIODO.FechaInicial & "   FechaFinal : " & mPERIODO.FechaFinal)
                        Dim dRowsAusencias = mTRABAJADOR.GetAusentismos()
                        Dim sFiltro As String
                        Dim iTotal As Integer
                        ' When GetAusentismos returns Nothing, the count stays 0 and DPE is set to
                        ' 0.
                        If Not dRowsAusencias Is Nothing Then
                            ' Dates are written as #MM/dd/yyyy# literals in the filter expression,
                            ' so fecha_ausentismo is compared as a date, not as text. Two PE rows
                            ' dated inside the period give DPE = 2, since each row counts as one.
                            sFiltro = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                            iTotal = dRowsAusencias.Select(sFiltro).Length

                        End If
                        MessageBox.Show("FechaInicial : " & mPERIODO.FechaInicial & "   FechaFinal : " & mPERIODO.FechaFinal & "  total: " & iTotal)
                        mCONCEPTOS.Item("DPE").Total = iTotal

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " + ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' DDESC is copied from the worker's DiasDescanso. c_SEPD_SeptimoDia may scale it later, so
    ''' this must run before that routine.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as DAUS: a non-zero or Capturado Cap1 wins; otherwise the worker's
    ''' DiasIncapacidad is used.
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
    ''' Builds PIMSP as the sum of eight parts, computed from the dated rate row, the worker's
    ''' RIESGO_TRABAJO, SueldoIntegrado and the period's Dias. Two of those parts are also stored
    ''' separately in PROIV and PROCV. Day counts come from DAUS and DINCAP, so both must be final
    ''' first.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                Dim dPeriodo As CLS_PERIODO = mPERIODO
                Dim dConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' The base is UMA_Diario when the PIMSP concept's AplicaUma is exactly SI, and
                ' SalarioMinimoDf otherwise. Every threshold and cap below is a multiple of this
                ' base.
                Dim dSalarioMinimo As Double = IIf(dConceptos.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' dSalarioMinimo3 holds 25 times the base and dsalarioMinimo5 holds 3 times it;
                ' with a base of 100 they are 2500 and 300.
                Dim dSalarioMinimo3 As Double = dSalarioMinimo * 25
                Dim dsalarioMinimo5 As Double = dSalarioMinimo * 3
                ' Takes the newest rate row dated up to the period's end. With no row every rate
                ' stays 0, and only the work-risk part can be non-zero.
                Dim iRows() As Data.DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                Dim iRow As Data.DataRow
                Dim nPorcentajeRiesgo As Double
                Dim nPorcentajeCuotaFija As Double
                Dim nPorcentajeCuotaPatron As Double

                Dim nPorcentajeProteccionPatron As Double
                Dim nPorcentajeCreditoPatron As Double
                Dim nPorcentajeIVPE As Double
                Dim nPorcentajeGUARDERIAS As Double
                Dim nPorcentajeIVST As Double
                Dim nRetiro As Double
                Dim nRetiro1 As Double
                If iRows.Length > 0 Then
                    iRow = iRows(0)
                    nPorcentajeCuotaFija = iRow("cfp")
                    nPorcentajeCuotaPatron = iRow("cpp")
                    nPorcentajeProteccionPatron = iRow("pdp")
                    nPorcentajeCreditoPatron = iRow("crpp")
                    nPorcentajeIVPE = iRow("ivp")
                    nPorcentajeGUARDERIAS = iRow("guard")
                    nPorcentajeIVST = iRow("ivst")
                    ' Only retiro, cvp and APINF are guarded against DBNull. A null in any other
                    ' rate column raises an exception before PROIV, PROCV or PIMSP are written.
                    nRetiro = IIf(Not IsDBNull(iRow("retiro")), iRow("retiro"), 0)
                    nRetiro1 = IIf(Not IsDBNull(iRow("cvp")), iRow("cvp"), 0)
                    nPorcentajeRiesgo = IIf(Not IsDBNull(iRow("APINF")), iRow("APINF"), 0)
                End If

                With mCONCEPTOS
                    ' Assigning the Double totals to Integer rounds them, with halves going to the
                    ' even number. A DAUS of 3.49 left by c_SEPD_SeptimoDia therefore counts as 3
                    ' days here.
                    Dim iDNOM As Integer = .Item("DAUS").Total
                    Dim iDPEND As Integer = .Item("DINCAP").Total
                    Dim dTotalCuotaFija As Double
                    Dim dTotalCuotaPatron As Double
                    Dim dTotalProteccionPatron As Double
                    Dim dTotalCreditoPatron As Double
                    Dim dTotalRiesgoTrabajo As Double
                    Dim dTotalIvpe As Double
                    Dim dTotalGuardería As Double
                    Dim dTotalRetiroCV As Double
                    ' The work-risk percentage comes from the first row for this worker's Clave.
                    ' With no row the rate is 0, and so is the work-risk part.
                    Dim iRows2() As Data.DataRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                    Dim iRow2 As Data.DataRow
                    Dim dRiesgoTrabajo As Double
                    If iRows2.Length > 0 Then
                        iRow2 = iRows2(0)
                        dRiesgoTrabajo = iRow2("RIESGO_TRABAJO")
                    Else
                        dRiesgoTrabajo = 0
                    End If


                    ' The fixed, protection and credit parts subtract only incapacity days. Work
                    ' risk, IVPE, guarderías and retiro CV subtract incapacity days plus DAUS.
                    ' With Dias 7, DINCAP 1 and DAUS 2, the first group uses 6 days and the second
                    ' uses 4.
                    dTotalCuotaFija = dSalarioMinimo * (dPeriodo.Dias - iDPEND) * (nPorcentajeCuotaFija / 100)
                    ' Only the part of SueldoIntegrado above 3 times the base is charged. Base
                    ' 100, SueldoIntegrado 450, 7 days and cpp 1.10 give (450 - 300) * 7 * 0.011 =
                    ' 11.55; at 300 or below the part is 0.
                    If mTRABAJADOR.SueldoIntegrado > dsalarioMinimo5 Then
                        dTotalCuotaPatron = (mTRABAJADOR.SueldoIntegrado - dsalarioMinimo5) * (dPeriodo.Dias - iDPEND) * (nPorcentajeCuotaPatron / 100)
                    Else
                        dTotalCuotaPatron = 0
                    End If
                    dTotalProteccionPatron = mTRABAJADOR.SueldoIntegrado * (dPeriodo.Dias - iDPEND) * (nPorcentajeProteccionPatron / 100)
                    dTotalCreditoPatron = mTRABAJADOR.SueldoIntegrado * (dPeriodo.Dias - iDPEND) * (nPorcentajeCreditoPatron / 100)
                    dTotalRiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (dPeriodo.Dias - (iDPEND + iDNOM)) * (dRiesgoTrabajo / 100)
                    ' At or above 25 times the base, the salary is replaced by base times the ivst
                    ' value. Below that, the actual SueldoIntegrado is used.
                    If mTRABAJADOR.SueldoIntegrado >= dSalarioMinimo3 Then
                        dTotalIvpe = dSalarioMinimo * nPorcentajeIVST * (dPeriodo.Dias - (iDPEND + iDNOM)) * (nPorcentajeIVPE / 100)
                    Else
                        dTotalIvpe = mTRABAJADOR.SueldoIntegrado * (dPeriodo.Dias - (iDPEND + iDNOM)) * (nPorcentajeIVPE / 100)
                    End If
                    dTotalGuardería = mTRABAJADOR.SueldoIntegrado * (dPeriodo.Dias - (iDPEND + iDNOM)) * (nPorcentajeGUARDERIAS / 100)
                    ' Same switch at 25 times the base as for IVPE, applied with the cvp rate.
                    If mTRABAJADOR.SueldoIntegrado >= dSalarioMinimo3 Then
                        dTotalRetiroCV = dSalarioMinimo * nPorcentajeIVST * (dPeriodo.Dias - (iDPEND + iDNOM)) * (nRetiro1 / 100)
                        Dim dNominaAus As Double = .Item("DNOM").Total
                        Dim dNominaIncap As Double = .Item("DPEND").Total
                        Dim dRetiroPor As Double = nPorcentajeRiesgo / 100
                    Else
                        dTotalRetiroCV = mTRABAJADOR.SueldoIntegrado * (dPeriodo.Dias - (iDPEND + iDNOM)) * (nRetiro1 / 100)
                        Dim dSueldoAus As Double = mTRABAJADOR.SueldoIntegrado
                        Dim dNominaAus As Double = .Item("DNOM").Total
                        Dim dNominaIncap As Double = .Item("DPEND").Total
                        Dim dRetiroPor As Double = nPorcentajeRiesgo / 100
                    End If
                    ' PROIV and PROCV repeat the IVPE and retiro CV parts already counted inside
                    ' PIMSP.
                    .Item("PROIV").Total = dTotalIvpe
                    .Item("PROCV").Total = dTotalRetiroCV
                    .Item("PIMSP").Total = dTotalCuotaFija + dTotalCuotaPatron + dTotalProteccionPatron + dTotalCreditoPatron + dTotalRiesgoTrabajo + dTotalIvpe + dTotalGuardería + dTotalRetiroCV
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iDAUS As Integer = .Item("DAUS").Total
                    ' Five percent of SueldoIntegrado for each day not in DAUS, with DAUS rounded
                    ' to Integer first. SueldoIntegrado 400, Dias 7 and DAUS 2 give 400 * 5 * 0.05
                    ' = 100. A DAUS above Dias makes the result negative.
                    .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - iDAUS) * 0.05
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prorates the yearly aguinaldo days from the integration table over DNOM plus DPEND days at
    ''' SueldoDiario, and stores the result in PROAG.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTotal As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iRows() As Data.DataRow
                    ' antiguedad counts full years served plus one. Hired in one December with the
                    ' period ending the next January gives 0 full years, so antiguedad is 1.
                    Dim iAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The row must match the trimmed TipoTrabajador and the exact antiguedad. When
                    ' none matches, mTotal stays 0 and PROAG is still written as 0, replacing any
                    ' earlier value.
                    iRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iAntiguedad & "'")
                    If iRows.Length > 0 Then
                        Dim iRow As Data.DataRow = iRows(0)

                        Dim nFactorAguinaldo As Integer = iRow("dias_aguinaldo")
                        ' The / operator divides in floating point, so 15 / 365 is not cut to 0.
                        ' With 15 days, DNOM 7, DPEND 0 and SueldoDiario 300: 15 / 365 * 7 * 300 =
                        ' 86.30.
                        mTotal = (nFactorAguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("PROAG").Total = mTotal
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but the result goes to AGUI, so
    ''' both can run in one calculation.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTotal As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iRows() As Data.DataRow
                    Dim iAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    iRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iAntiguedad & "'")
                    If iRows.Length > 0 Then
                        Dim iRow As Data.DataRow = iRows(0)

                        Dim nFactorAguinaldo As Integer = iRow("dias_aguinaldo")
                        mTotal = (nFactorAguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("AGUI").Total = mTotal
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same lookup as the aguinaldo provision, but using dias_vacaciones. 6 days, DNOM 7 and
    ''' SueldoDiario 300 give 6 / 365 * 7 * 300 = 34.52 in PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTotal As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iRows() As Data.DataRow
                    Dim iAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    iRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iAntiguedad & "'")
                    If iRows.Length > 0 Then
                        Dim iRow As Data.DataRow = iRows(0)

                        Dim nFactorVacaciones As Integer = iRow("dias_vacaciones")
                        mTotal = (nFactorVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("PVAC").Total = mTotal
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The vacation provision scaled by porcentaje_prima. With the PVAC example and a 25 percent
    ''' prima, the result is 34.52 * 0.25 = 8.63.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTotal As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim iRows() As Data.DataRow
                    Dim iAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    iRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iAntiguedad & "'")
                    If iRows.Length > 0 Then
                        Dim iRow As Data.DataRow = iRows(0)

                        Dim nFactorVacaciones As Integer = iRow("dias_vacaciones")
                        ' porcentaje_prima is read as Double, but dias_vacaciones is read into an
                        ' Integer, so a fractional day figure in the table would be rounded.
                        Dim nPorcentajePrima As Double = iRow("porcentaje_prima")
                        mTotal = (nFactorVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (nPorcentajePrima / 100)
                    End If
                    .Item("PROPV").Total = mTotal
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim iDNOM As Integer = .Item("DAUS").Total
                ' Two percent of SueldoIntegrado for each day not in DAUS, with DAUS rounded to
                ' Integer. SueldoIntegrado 400, Dias 7 and DAUS 2 give 400 * 5 * 0.02 = 40.
                Dim iSAR As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - iDNOM) * (2 / 100)
                .Item("SAR").Total = iSAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

#Region "GRANJAS"
    ''' <summary>
    ''' PERC sums every P-type concept marked Totaliza. NOGR sums every P-type concept whose
    ''' ClaseCon is AJUSTE, whether or not it totals, so one concept can count in both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                         , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Both accumulators are zeroed before the loop, so a rerun does not add onto the
                ' previous sum.
                .Item("PERC").Total = 0
                .Item("NOGR").Total = 0
                Dim X As CLS_CONCEPTO
                For Each X In mCONCEPTOS
                    ' Each concept's current Total is added as it stands, so every perception must
                    ' be computed before this loop.
                    If X.TipoConcepto.Trim = "P" And X.Totaliza Then
                        mCONCEPTOS.Item("PERC").Total += X.Total
                    End If
                    If X.TipoConcepto.Trim = "P" And X.ClaseCon.Trim = "AJUSTE" Then
                        mCONCEPTOS.Item("NOGR").Total += X.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' DEDU is reset, then takes the Total of every D-type concept marked Totaliza, so
                ' deductions must be final before this runs.
                .Item("DEDU").Total = 0
                Dim X As CLS_CONCEPTO
                For Each X In mCONCEPTOS
                    If X.TipoConcepto.Trim = "D" And X.Totaliza Then
                        mCONCEPTOS.Item("DEDU").Total += X.Total
                    End If
                Next
            End With

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is PERC minus DEDU, so both totalizers must run first. With PERC 5000
                ' and DEDU 800, the net is 4200.
                Dim dTotal As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three outputs are cleared first, so a change of payment type leaves no stale
                ' amount under the old one.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' TipoPago is trimmed and upper-cased, then sends the net to TARJ, CHEQ or TOTA.
                ' Any other value leaves all three at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = dTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = dTotal
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = dTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
