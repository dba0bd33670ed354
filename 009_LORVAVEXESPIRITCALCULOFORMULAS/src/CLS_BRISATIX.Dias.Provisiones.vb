' Payroll formula routines for one worker and one period. Each public function reads the concept
' collection passed in and fills the Total of one or more keyed concepts; some also fill Cap1,
' Exento and Gravado. Results go into that collection rather than being returned. Day-count
' functions take a captured Cap1 value when the concept is marked captured, and otherwise a
' property of the worker. Provision functions multiply salaries by day totals and by rates looked
' up in shared DataTables and in gPARAMS02. Several functions read Totals that others here set,
' such as DAUS, DINCAP, DVIG and SEPD, so day counts must run before the seventh-day and provision
' formulas in a pass. Each function catches its own exceptions and shows them in a MessageBox, so
' a failure leaves that concept with whatever value it already held.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODELO
#End Region

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets DVAC.Total. When DVAC is captured, a nonzero Cap1 wins: Cap1 3 gives Total 3. A
    ''' captured zero leaves Total as it was. When DVAC is not captured, the worker's DiasVacaciones
    ''' is used only if positive, so 0 or a negative count also leaves Total untouched. The period,
    ''' annual, balance and overtime arguments are accepted but not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR

            Dim dVacaciones As Integer
            With mCONCEPTOS
                If .Item("DVAC").Capturado Then
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    dVacaciones = mTra.DiasVacaciones
                    If dVacaciones > 0 Then
                        .Item("DVAC").Total = dVacaciones
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes DVIG for the worker. A captured DVIG copies Cap1. Otherwise it starts from
    ''' DiasTrabajados less vDias and caps at 6 for 'S' periods. When PagoVigencia is "NO" it also
    ''' deducts the nine day concepts summed in vPsns, and it ends clamped at 0. Every concept named
    ''' in vDias and vPsns must already hold its Total.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTra As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCon As CLS_COLLECTION_CONCEPTOS
        Dim vDias As Double = 0, vPsns As Double = 0

        Try
            mTra = mTRABAJADOR
            mPer = mPERIODO
            mCon = mCONCEPTOS

            With mCon
                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' vDias takes DVAC.Cap1 rather than DVAC.Total, so the vacation days
                    ' subtracted here are whatever Cap1 holds, independent of a Total that
                    ' c_DIAS_DiasVacaciones filled from the worker's DiasVacaciones.
                    vDias = .Item("DVAC").Cap1 + .Item("DIASC").Total + .Item("DIASX").Total + .Item("DPXP").Total + .Item("DIASZ").Total
                    vPsns = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASU").Total

                    .Item("DVIG").Total = mTra.DiasTrabajados - vDias
                    ' Only the first letter of the trimmed period category matters. An 'S' period
                    ' never exceeds 6 days in this method. Example: DiasTrabajados 10 and vDias 1
                    ' give 9, which is cut to 6.
                    If Mid(mPer.Categoria.Trim(), 1, 1) = "S" And .Item("DVIG").Total > 6 Then .Item("DVIG").Total = 6
                    ' With PagoVigencia "NO", vPsns is handled per category. An 'S' period with 6
                    ' or more such days gets a flat 6, and a 'Q' period with 15 or more and
                    ' PagoConfianza set gets a flat 15. Every other case subtracts vPsns. Example:
                    ' an 'S' period at 6 with vPsns 2 ends at 4; with vPsns 7 it becomes 6.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If Mid(mPer.Categoria.Trim(), 1, 1) = "S" And vPsns >= 6 Then
                            .Item("DVIG").Total = 6
                        ElseIf Mid(mPer.Categoria.Trim(), 1, 1) = "Q" And vPsns >= 15 And gPARAMS02.PagoConfianza Then
                            .Item("DVIG").Total = 15
                        Else
                            .Item("DVIG").Total -= vPsns

                        End If
                    End If

                    Dim dIni As Date
                    Dim dFin As Date
                    ' TipoCorteVacaciones "A" selects the period's cut dates as the window; any
                    ' other value uses the period's ordinary start and end dates.
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        dIni = mPer.FechaCorteInicial
                        dFin = mPer.FechaCorteFinal
                    Else
                        dIni = mPer.FechaInicial
                        dFin = mPer.FechaFinal
                    End If

                    ' A last movement date falling inside the window moves its start up to that
                    ' date, so earlier days drop out of the window.
                    If mTra.FechaUltimoMov >= dIni And mTra.FechaUltimoMov <= dFin Then
                        dIni = mTra.FechaUltimoMov
                    End If
                    Dim vFiltro As String = "(CLAVE_TRABAJADOR = '" & mTra.Clave.Trim() & "') and (fecha >= '" &
                Format(dIni, "dd/MM/yyyy") & "' and fecha <='" & Format(dFin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                    Dim dVac = gdtVACACIONES.Select(vFiltro)
                    Dim vTotal As Integer = dVac.Length
                    ' Subtracting vPsns can go below zero: 4 days less 5 gives -1, which is raised
                    ' to 0 here.
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTra.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills SEPD. Under PagoVigencia "NO" with fewer than 7 DAUS days, it also prices each day
    ''' concept at SueldoDiario into a money concept. DIASF, DIASJ, DIASM, DIAST, DIASO, DIASP,
    ''' DIASR and DIASS become negative amounts in 02A, 02L, 02C, 02D, 02E, 02F, 02G and 02H. DIASC
    ''' and DIASX become positive amounts in 02I and 02J. Each target gets Cap1 equal to the day
    ''' count, Exento 0, and Gravado equal to Total.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTra As CLS_TRABAJADORc
        Try
            mTra = mTRABAJADOR

            With mCONCEPTOS
                Dim dAux As Double

                ' Day counts in the block below are multiplied by this factor before pricing,
                ' except DIASO: 2 days become 2.32.
                Dim FACTOR_PAGO As Double = 1.16

                .Item("SEPD").Total = 0
                ' sdsPI is one sixth of the base day count: DNOM when PagoVigencia is "NO", DVIG
                ' otherwise. 6 days give 1 and 4 days give about 0.667. It is declared without a
                ' type, so it holds the quotient as an Object.
                Dim sdsPI
                If gPARAMS02.PagoVigencia = "NO" Then
                    sdsPI = .Item("DNOM").Total / 6
                Else
                    sdsPI = .Item("DVIG").Total / 6
                End If
                .Item("SEPD").Cap1 = 0
                .Item("SEPD").Total = sdsPI
                ' The DAUS test reads the value left by c_DAUS_DiasAusentismos. At 7 or more, or
                ' with PagoVigencia other than "NO", none of the 02x concepts are written and they
                ' keep earlier values.
                If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                    If .Item("DIASF").Total >= 1 Then
                        ' Worked example: DIASF 2 and SueldoDiario 300 give dAux 2.32 after
                        ' TruncaDecimalesDos, so 02A gets Cap1 2 and Total and Gravado -696. A
                        ' count below 1 skips the concept entirely, leaving its previous amounts.
                        dAux = .Item("DIASF").Total * FACTOR_PAGO
                        dAux = CLS_TRABAJADORc.TruncaDecimalesDos(dAux, 2)
                        .Item("02A").Cap1 = .Item("DIASF").Total
                        .Item("02A").Total = dAux * mTRABAJADOR.SueldoDiario * -1
                        .Item("02A").Exento = 0
                        .Item("02A").Gravado = dAux * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Item("DIASJ").Total >= 1 Then
                        dAux = .Item("DIASJ").Total * FACTOR_PAGO
                        dAux = CLS_TRABAJADORc.TruncaDecimalesDos(dAux, 2)
                        .Item("02L").Cap1 = .Item("DIASJ").Total
                        .Item("02L").Total = dAux * mTRABAJADOR.SueldoDiario * -1
                        .Item("02L").Exento = 0
                        .Item("02L").Gravado = dAux * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Item("DIASM").Total >= 1 Then
                        dAux = .Item("DIASM").Total * FACTOR_PAGO
                        dAux = CLS_TRABAJADORc.TruncaDecimalesDos(dAux, 2)
                        .Item("02C").Cap1 = .Item("DIASM").Total
                        .Item("02C").Total = dAux * mTRABAJADOR.SueldoDiario * -1
                        .Item("02C").Exento = 0
                        .Item("02C").Gravado = dAux * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Item("DIAST").Total >= 1 Then
                        dAux = .Item("DIAST").Total * FACTOR_PAGO
                        dAux = CLS_TRABAJADORc.TruncaDecimalesDos(dAux, 2)
                        .Item("02D").Cap1 = .Item("DIAST").Total
                        .Item("02D").Total = dAux * mTRABAJADOR.SueldoDiario * -1
                        .Item("02D").Exento = 0
                        .Item("02D").Gravado = dAux * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Item("DIASO").Total >= 1 Then
                        ' DIASO is the one count priced without FACTOR_PAGO or TruncaDecimalesDos:
                        ' 2 days at 300 give -600.
                        dAux = .Item("DIASO").Total
                        .Item("02E").Cap1 = .Item("DIASO").Total
                        .Item("02E").Total = dAux * mTRABAJADOR.SueldoDiario * -1
                        .Item("02E").Exento = 0
                        .Item("02E").Gravado = dAux * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Item("DIASP").Total >= 1 Then
                        dAux = .Item("DIASP").Total * FACTOR_PAGO
                        dAux = CLS_TRABAJADORc.TruncaDecimalesDos(dAux, 2)
                        .Item("02F").Cap1 = .Item("DIASP").Total
                        .Item("02F").Total = dAux * mTRABAJADOR.SueldoDiario * -1
                        .Item("02F").Exento = 0
                        .Item("02F").Gravado = dAux * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Item("DIASR").Total >= 1 Then
                        dAux = .Item("DIASR").Total * FACTOR_PAGO
                        dAux = CLS_TRABAJADORc.TruncaDecimalesDos(dAux, 2)
                        .Item("02G").Cap1 = .Item("DIASR").Total
                        .Item("02G").Total = dAux * mTRABAJADOR.SueldoDiario * -1
                        .Item("02G").Exento = 0
                        .Item("02G").Gravado = dAux * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Item("DIASS").Total >= 1 Then
                        dAux = .Item("DIASS").Total * FACTOR_PAGO
                        dAux = CLS_TRABAJADORc.TruncaDecimalesDos(dAux, 2)
                        .Item("02H").Cap1 = .Item("DIASS").Total
                        .Item("02H").Total = dAux * mTRABAJADOR.SueldoDiario * -1
                        .Item("02H").Exento = 0
                        .Item("02H").Gravado = dAux * mTRABAJADOR.SueldoDiario * -1
                    End If

                    If .Item("DIASC").Total >= 1 Then
                        dAux = .Item("DIASC").Total * FACTOR_PAGO
                        dAux = CLS_TRABAJADORc.TruncaDecimalesDos(dAux, 2)
                        .Item("02I").Cap1 = .Item("DIASC").Total
                        ' DIASC and DIASX have no -1 multiplier, so these two produce positive
                        ' amounts: 1 day at 300 gives 1.16 × 300 = 348.
                        .Item("02I").Total = dAux * mTRABAJADOR.SueldoDiario
                        .Item("02I").Exento = 0
                        .Item("02I").Gravado = dAux * mTRABAJADOR.SueldoDiario
                    End If

                    If .Item("DIASX").Total >= 1 Then
                        dAux = .Item("DIASX").Total * FACTOR_PAGO
                        dAux = CLS_TRABAJADORc.TruncaDecimalesDos(dAux, 2)
                        .Item("02J").Cap1 = .Item("DIASX").Total
                        .Item("02J").Total = dAux * mTRABAJADOR.SueldoDiario
                        .Item("02J").Exento = 0
                        .Item("02J").Gravado = dAux * mTRABAJADOR.SueldoDiario
                    End If

                    ' This repeats the enclosing test, evaluated before DAUS changes, so inside
                    ' the block it holds and DAUS is replaced by the sum of nine day concepts.
                    ' That sum includes DINCAP and DIASJ but not DIASC or DIASX, and later readers
                    ' of DAUS such as c_PIMSP_PROVISION_IMSS_ see it.
                    If gPARAMS02.PagoVigencia = "NO" And .Item("DAUS").Total < 7 Then
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total +
                                              .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTra.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function 'Septimo Dia

    ''' <summary>
    ''' DAUS takes Cap1 whenever Cap1 is nonzero or the concept is captured, so a captured zero
    ''' forces 0 and an uncaptured nonzero Cap1 also wins. Only when neither holds is the worker's
    ''' DiasAusentismo used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = mTra.DiasAusentismo
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the rows from mTra.GetAusentismos() dated within the period whose tipo_ausentismo is
    ''' 'PE' and stores that count in DPE. When the table is Nothing, vTotal stays 0, so DPE is
    ''' still written, as 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO

            System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPer.FechaInicial & "   FechaFinal : " & mPer.FechaFinal)
            Dim vDatos As DataTable
            Dim vTotal As Integer
            vDatos = mTra.GetAusentismos()
            If Not vDatos Is Nothing Then
                Dim vFiltro As String
                ' Dates go in as #MM/dd/yyyy# literals, the form DataTable expressions read as
                ' dates. Both ends are inclusive, so rows on the period's first and last day both
                ' count.
                vFiltro = "(fecha_ausentismo>=#" & Format(mPer.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" &
                    Format(mPer.FechaFinal, "MM/dd/yyyy") & "#)" & " AND (tipo_ausentismo IN ('PE'))"
                Dim dFJ() As DataRow = vDatos.Select(vFiltro)
                vTotal = dFJ.Length
            End If
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & mPer.FechaInicial & "   FechaFinal : " & mPer.FechaFinal & "  total: " & vTotal)
            mCon("DPE").Total = vTotal
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso straight into DDESC; no captured value can override it.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same override rule as DAUS: a nonzero Cap1 or the captured flag wins, otherwise the worker's
    ''' DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
    End Function 'DiasIncapacidad

    ''' <summary>
    ''' Computes PIMSP as the sum of eight components and stores two of them separately, Prov6 in
    ''' PROIV and ProvCV in PROCV. Rates come from the newest dbPORCIMSS row and the risk percentage
    ''' from the worker's row in gdtREgPATRONALES. Day bases come from concept Totals set earlier,
    ''' so DAUS, DINCAP, DIASM, DIAST, SEPD and the other day concepts must be filled first.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            mCon = mCONCEPTOS

            ' The base daily amount is gPARAMS02.UMA_Diario when PIMSP's AplicaUma is "SI",
            ' otherwise gPARAMS02.SalarioMinimoDf. Multiples of 25 and 3 of it serve as thresholds
            ' below: a base of 100 gives 2500 and 300.
            Dim SalMinimo As Double = IIf(mCon.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SalMin25 As Double = SalMinimo * 25
            Dim SalMin3 As Double = SalMinimo * 3
            Dim FiltroPorcIMSS As String
            Dim filasPORCIMSS() As DataRow

            'filtrar el ultimo registro que hay en la tabla PORCENTAJES IMSS
            FiltroPorcIMSS = "FECHA<='" & Now & "'"
            ' Rows dated up to now are sorted newest first and only the first is read. With no
            ' such row every rate stays 0, so only Prov5, which uses Riesgo, can be nonzero.
            filasPORCIMSS = dbPORCIMSS.Select(FiltroPorcIMSS, "FECHA DESC")

            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim IVP As Double
            Dim Guard As Double
            Dim Retiro As Double
            Dim IVST As Double
            Dim CVP As Double
            Dim APINF As Double
            If filasPORCIMSS.Length > 0 Then
                With filasPORCIMSS(0)
                    CFP = .Item("cfp")
                    CPP = .Item("cpp")
                    PDP = .Item("pdp")
                    CRPP = .Item("crpp")
                    IVP = .Item("ivp")
                    Guard = .Item("guard")
                    IVST = .Item("ivst")
                    ' Only retiro, cvp and APINF default to 0 on DBNull. A null in the other seven
                    ' columns makes the conversion to Double throw; the catch then shows the
                    ' message and no output concept is written.
                    Retiro = IIf(IsDBNull(.Item("retiro")) = False, .Item("retiro"), 0)
                    CVP = IIf(IsDBNull(.Item("cvp")) = False, .Item("cvp"), 0)
                    APINF = IIf(IsDBNull(.Item("APINF")) = False, .Item("APINF"), 0)
                End With
            End If

            Dim Prov1 As Double, Prov2 As Double, Prov3 As Double, Prov4 As Double, Prov5 As Double, Prov6 As Double, Prov7 As Double, ProvCV As Double, ProvINF As Double

            ' Two day bases are used below: dProd - iInc for Prov1 to Prov4, and dProd - (iAus +
            ' iInc) for Prov5 to Prov7 and ProvCV. Example: dProd 7, iInc 0 and iAus 1 give 7 and
            ' 6.
            Dim iAus As Integer = mCon("DAUS").Total
            Dim iInc As Integer = mCon("DINCAP").Total + mCon("DIASM").Total + mCon("DIAST").Total
            Dim dProd As Double = mCon("DNOM").Total + mCon("SEPD").Total + mCon("DVAC").Total + mCon("DPEND").Total + mCon("DIASC").Total + mCon("DIASZ").Total

            Dim FiltroRiesgos As String
            Dim filasRiesgos() As DataRow

            FiltroRiesgos = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
            filasRiesgos = gdtREgPATRONALES.Select(FiltroRiesgos)

            Dim Riesgo As Double
            ' Only the first matching row is read. A worker with no row gets Riesgo 0 and
            ' therefore Prov5 0.
            If filasRiesgos.Length > 0 Then
                With filasRiesgos(0)
                    Riesgo = .Item("RIESGO_TRABAJO")
                End With
            Else
                Riesgo = 0
            End If


            ' Prov1 prices days at the base amount, not at the worker's salary: base 100, 7 days
            ' and CFP 20 give 140.
            Prov1 = (SalMinimo * (dProd - iInc)) * (CFP / 100)

            ' Prov2 applies only to the part of SueldoIntegrado above three times the base. A
            ' salary of 400 against 300 leaves 100 per day, so 7 days at CPP 1 give 7. At or below
            ' the threshold Prov2 is 0.
            If mTRABAJADOR.SueldoIntegrado > SalMin3 Then
                Prov2 = (mTRABAJADOR.SueldoIntegrado - SalMin3) * (dProd - iInc) * (CPP / 100)
            Else
                Prov2 = 0
            End If

            Prov3 = (mTRABAJADOR.SueldoIntegrado * (dProd - iInc) * (PDP / 100))
            Prov4 = (mTRABAJADOR.SueldoIntegrado * (dProd - iInc) * (CRPP / 100))

            Prov5 = (mTRABAJADOR.SueldoIntegrado * (dProd - (iAus + iInc))) * (Riesgo / 100)
            ' At or above 25 times the base, the daily amount for Prov6 becomes SalMinimo × IVST
            ' from the rate row instead of SueldoIntegrado. With base 100 and IVST 25, a salary of
            ' 3000 is priced at 2500 a day.
            If mTRABAJADOR.SueldoIntegrado >= SalMin25 Then
                Prov6 = (SalMinimo * IVST) * (dProd - (iAus + iInc)) * (IVP / 100)
            Else
                Prov6 = mTRABAJADOR.SueldoIntegrado * (dProd - (iAus + iInc)) * (IVP / 100)
            End If
            Prov7 = mTRABAJADOR.SueldoIntegrado * (dProd - (iAus + iInc)) * (Guard / 100)

            ' ProvCV uses the same salary cap as Prov6, with the CVP rate and the day base that
            ' subtracts absences.
            If mTRABAJADOR.SueldoIntegrado >= SalMin25 Then
                ProvCV = (SalMinimo * IVST) * (dProd - (iAus + iInc)) * (CVP / 100)
                ProvINF = APINF / 100
            Else
                ProvCV = mTRABAJADOR.SueldoIntegrado * (dProd - (iAus + iInc)) * (CVP / 100)
                ProvINF = mTRABAJADOR.SueldoIntegrado
                ProvINF = APINF / 100
            End If
            mCon("PROIV").Total = Prov6
            mCon("PROCV").Total = ProvCV
            ' PROIV and PROCV hold Prov6 and ProvCV, which are also included in the PIMSP total.
            mCon("PIMSP").Total = Prov1 + Prov2 + Prov3 + Prov4 + Prov5 + Prov6 + Prov7 + ProvCV

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PINFP is SueldoIntegrado × 0.05 over the same productive day sum as the IMSS provision, less
    ''' DAUS: 400 × (7 - 1) × 0.05 = 120. There is no clamp, so DAUS above the day sum yields a
    ''' negative amount.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTra As CLS_TRABAJADORc
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            mTra = mTRABAJADOR
            mCon = mCONCEPTOS
            Dim iAusentismos As Integer = mCon.Item("DAUS").Total
            Dim dProduc As Double = mCon.Item("DNOM").Total + mCon.Item("SEPD").Total + mCon.Item("DVAC").Total + mCon.Item("DPEND").Total + mCon.Item("DIASC").Total + mCon.Item("DIASZ").Total

            mCon("PINFP").Total = mTra.SueldoIntegrado * (dProduc - iAusentismos) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prorates dias_aguinaldo from the dbTIPOSINTEGRACION row matching the worker's TipoTrabajador
    ''' and seniority over DNOM + DPEND + SEPD days at SueldoDiario, and stores the result in PROAG.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            mCon = mCONCEPTOS

            ' Completed years of service plus 1. A hire in December with a period ending the
            ' next January gives 0 + 1 = 1.
            Dim ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim DAntiguedad() As DataRow
            Dim dAguinaldos As Double

            ' The seniority is compared as quoted text, and only the first matching row is read.
            ' When none matches, dAguinaldos keeps its 0 default and PROAG is written as 0.
            DAntiguedad = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If DAntiguedad.Length > 0 Then
                dAguinaldos = CInt(DAntiguedad(0).Item("dias_aguinaldo"))
                ' CInt turns the table value into a whole number before prorating. Example: 15
                ' days a year, 7 period days and SueldoDiario 300 give 15 / 365 × 7 × 300 ≈ 86.30.
                dAguinaldos = (dAguinaldos / 365) * (mCon.Item("DNOM").Total + mCon.Item("DPEND").Total + mCon.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCon("PROAG").Total = dAguinaldos
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, written to AGUI instead, so when
    ''' both run in one pass the two concepts receive equal amounts.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            mCon = mCONCEPTOS

            Dim ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim DAntiguedad() As DataRow
            Dim dAguinaldos As Double

            DAntiguedad = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If DAntiguedad.Length > 0 Then
                dAguinaldos = CInt(DAntiguedad(0).Item("dias_aguinaldo"))
                dAguinaldos = (dAguinaldos / 365) * (mCon.Item("DNOM").Total + mCon.Item("DPEND").Total + mCon.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCon("AGUI").Total = dAguinaldos
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same seniority lookup and proration, but it reads dias_vacaciones and writes PVAC. Example:
    ''' 12 days a year, 7 period days and SueldoDiario 300 give 12 / 365 × 7 × 300 ≈ 69.04. No
    ''' matching row leaves PVAC at 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCon As CLS_COLLECTION_CONCEPTOS
            mCon = mCONCEPTOS

            Dim ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim DAntiguedad() As DataRow
            Dim dVacacInaprop As Double

            DAntiguedad = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If DAntiguedad.Length > 0 Then
                dVacacInaprop = CInt(DAntiguedad(0).Item("dias_vacaciones"))
                dVacacInaprop = (dVacacInaprop / 365) * (mCon.Item("DNOM").Total + mCon.Item("DPEND").Total + mCon.Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCon("PVAC").Total = dVacacInaprop
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

End Class
