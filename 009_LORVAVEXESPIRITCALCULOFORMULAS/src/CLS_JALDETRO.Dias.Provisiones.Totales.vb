' Computes one worker's payroll day counts and employer provisions for one period. Each method
' writes its result into the Total (and sometimes Cap1, Exento, Gravado) of entries in a concept
' collection keyed by code, instead of returning it. The day methods take a captured value or a
' worker property. c_SEPD_SeptimoDia turns absence-day concepts into negative "02x" concepts and
' rebuilds DAUS. The provision methods read those day totals plus the global tables dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION, and c_PERC and c_DEDU then sum every concept by type.
' Since each method reads totals written by others, the day counts must be set before the
' provisions, and the sums must run last.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Data.OleDb
Imports System
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO


    '''<summary>
    '''___________________________________________________________________________________________________________
    '''___    NOMBRE    : c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc,mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
    '''___    FUNCION   : Calcula el concepto de Septimo dia.
    '''___________________________________________________________________________________________________________
    '''</summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The worker is copied to a local before the Try so that the Catch can put the worker's
        ' Clave in the error message.
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Try
            lTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                ' The multiplier is applied to each day count before TruncaDecimalesDos. With its
                ' value of 1, the count passes through unchanged apart from that call.
                Dim prmMult As Double = 1
                ' SEPD is zeroed first so a total left over from an earlier pass cannot survive.
                ' Both branches below then set it again.
                .Item("SEPD").Total = 0
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim totDias As Integer = 1
                Else
                    Dim totDias As Integer = 1
                End If
                ' A captured seventh-day value always wins. In that case no "02x" concepts are
                ' generated and DAUS is left as it was.
                If .Item("SEPD").Capturado Then
                    .Item("SEPD").Total = .Item("SEPD").Cap1
                Else
                    ' When nothing was captured, the seventh day defaults to 1, and Cap1 is set to
                    ' match so later readers of Cap1 and Total agree.
                    .Item("SEPD").Cap1 = 1
                    .Item("SEPD").Total = 1
                    ' Deductions are generated only when PagoVigencia is exactly "NO" and DAUS is
                    ' below 7. DAUS must already hold its value from c_DAUS_DiasAusentismos. VB's
                    ' And evaluates both sides. With DAUS at 7 or more, SEPD stays 1 and no "02x"
                    ' concept is touched.
                    If gPARAMS02.PagoVigencia = "NO" And mCONCEPTOS.Item("DAUS").Total < 7 Then
                        Dim mImporte As Double
                        ' Each block below maps one day concept to one deduction concept (DIASF to
                        ' 02A, DIASJ to 02L, DIASM to 02C, and so on). A block writes only when
                        ' its day total is at least 1. Otherwise the target concept keeps whatever
                        ' values it already had. Example: DIASF 2 and SueldoDiario 300.50 give
                        ' Cap1 2, Total -601, Gravado -601 and Exento 0.
                        If mCONCEPTOS("DIASF").Total >= 1 Then
                            mImporte = (mCONCEPTOS("DIASF").Total * prmMult)
                            mImporte = CLS_TRABAJADORc.TruncaDecimalesDos(mImporte, 2)
                            ' Cap1 stores the raw day count, not the processed mImporte. The
                            ' amount itself is priced from mImporte.
                            mCONCEPTOS("02A").Cap1 = CDbl(mCONCEPTOS("DIASF").Total)
                            mCONCEPTOS("02A").Total = mImporte * mTRABAJADOR.SueldoDiario * -1
                            mCONCEPTOS("02A").Exento = 0
                            mCONCEPTOS("02A").Gravado = (mImporte * mTRABAJADOR.SueldoDiario) * -1
                        End If

                        ' DIASJ feeds 02L, breaking the alphabetical pairing of the other blocks.
                        If mCONCEPTOS("DIASJ").Total >= 1 Then
                            mImporte = mCONCEPTOS("DIASJ").Total * prmMult
                            mImporte = CLS_TRABAJADORc.TruncaDecimalesDos(mImporte, 2)
                            mCONCEPTOS("02L").Cap1 = CDbl(mCONCEPTOS("DIASJ").Total)
                            mCONCEPTOS("02L").Total = mImporte * mTRABAJADOR.SueldoDiario * -1
                            mCONCEPTOS("02L").Exento = 0
                            mCONCEPTOS("02L").Gravado = (mImporte * mTRABAJADOR.SueldoDiario) * -1
                        End If
                        If mCONCEPTOS("DIASM").Total >= 1 Then
                            mImporte = mCONCEPTOS("DIASM").Total * prmMult
                            mImporte = CLS_TRABAJADORc.TruncaDecimalesDos(mImporte, 2)
                            mCONCEPTOS("02C").Cap1 = CDbl(mCONCEPTOS("DIASM").Total)
                            mCONCEPTOS("02C").Total = mImporte * mTRABAJADOR.SueldoDiario * -1
                            mCONCEPTOS("02C").Exento = 0
                            mCONCEPTOS("02C").Gravado = mImporte * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If mCONCEPTOS("DIAST").Total >= 1 Then
                            mImporte = mCONCEPTOS("DIAST").Total * prmMult
                            mImporte = CLS_TRABAJADORc.TruncaDecimalesDos(mImporte, 2)
                            mCONCEPTOS("02D").Cap1 = CDbl(mCONCEPTOS("DIAST").Total)
                            mCONCEPTOS("02D").Total = mImporte * mTRABAJADOR.SueldoDiario * -1
                            mCONCEPTOS("02D").Exento = 0
                            mCONCEPTOS("02D").Gravado = mImporte * mTRABAJADOR.SueldoDiario * -1
                        End If

                        ' The DIASO count is used as is, without the multiplier or
                        ' TruncaDecimalesDos. A fractional count is therefore priced exactly.
                        If mCONCEPTOS("DIASO").Total >= 1 Then
                            mImporte = mCONCEPTOS("DIASO").Total
                            mCONCEPTOS("02E").Cap1 = CDbl(mCONCEPTOS("DIASO").Total)
                            mCONCEPTOS("02E").Total = mImporte * mTRABAJADOR.SueldoDiario * -1
                            mCONCEPTOS("02E").Exento = 0
                            mCONCEPTOS("02E").Gravado = mImporte * mTRABAJADOR.SueldoDiario * -1
                        End If

                        If mCONCEPTOS("DIASP").Total >= 1 Then
                            mImporte = (mCONCEPTOS("DIASP").Total * prmMult)
                            mImporte = CLS_TRABAJADORc.TruncaDecimalesDos(mImporte, 2)
                            mCONCEPTOS("02F").Cap1 = CDbl(mCONCEPTOS("DIASP").Total)
                            mCONCEPTOS("02F").Total = mImporte * mTRABAJADOR.SueldoDiario * -1
                            mCONCEPTOS("02F").Exento = 0
                            mCONCEPTOS("02F").Gravado = (mImporte * mTRABAJADOR.SueldoDiario) * -1
                        End If

                        If mCONCEPTOS("DIASR").Total >= 1 Then
                            mImporte = (mCONCEPTOS("DIASR").Total * prmMult)
                            mImporte = CLS_TRABAJADORc.TruncaDecimalesDos(mImporte, 2)
                            mCONCEPTOS("02G").Cap1 = CDbl(mCONCEPTOS("DIASR").Total)
                            mCONCEPTOS("02G").Total = mImporte * mTRABAJADOR.SueldoDiario * -1
                            mCONCEPTOS("02G").Exento = 0
                            mCONCEPTOS("02G").Gravado = (mImporte * mTRABAJADOR.SueldoDiario) * -1
                        End If

                        If mCONCEPTOS("DIASS").Total >= 1 Then
                            mImporte = mCONCEPTOS("DIASS").Total * prmMult
                            mImporte = CLS_TRABAJADORc.TruncaDecimalesDos(mImporte, 2)
                            mCONCEPTOS("02H").Cap1 = CDbl(mCONCEPTOS("DIASS").Total)
                            mCONCEPTOS("02H").Total = mImporte * mTRABAJADOR.SueldoDiario * -1
                            mCONCEPTOS("02H").Exento = 0
                            mCONCEPTOS("02H").Gravado = (mImporte * mTRABAJADOR.SueldoDiario) * -1
                        End If

                        ' Like DIASO, DIASC skips the multiplier and TruncaDecimalesDos.
                        If mCONCEPTOS("DIASC").Total >= 1 Then
                            mImporte = mCONCEPTOS("DIASC").Total
                            mCONCEPTOS("02I").Cap1 = CDbl(mCONCEPTOS("DIASC").Total)
                            mCONCEPTOS("02I").Total = mImporte * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS("02I").Exento = 0
                            mCONCEPTOS("02I").Gravado = (mImporte * mTRABAJADOR.SueldoDiario) * -1
                        End If

                        ' DIASX feeds 02J. It is also left out of the DAUS rebuild below.
                        If mCONCEPTOS("DIASX").Total >= 1 Then
                            mImporte = mCONCEPTOS("DIASX").Total * prmMult
                            mImporte = CLS_TRABAJADORc.TruncaDecimalesDos(mImporte, 2)
                            mCONCEPTOS("02J").Cap1 = CDbl(mCONCEPTOS("DIASX").Total)
                            mCONCEPTOS("02J").Total = mImporte * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS("02J").Exento = 0
                            mCONCEPTOS("02J").Gravado = (mImporte * mTRABAJADOR.SueldoDiario) * -1
                        End If

                        ' DAUS is overwritten with the sum of eight day concepts, DIASC and DIASX
                        ' excluded. Example: DIASF 1, DIASM 2 and the rest 0 give DAUS 3. The
                        ' provision methods later read this value as their absence count, not the
                        ' one set by c_DAUS_DiasAusentismos.
                        If gPARAMS02.PagoVigencia = "NO" And mCONCEPTOS.Item("DAUS").Total < 7 Then
                            mCONCEPTOS("DAUS").Total = mCONCEPTOS("DIASF").Total + _
                                    mCONCEPTOS("DIASM").Total + _
                                    mCONCEPTOS("DIAST").Total + _
                                    mCONCEPTOS("DIASO").Total + _
                                    mCONCEPTOS("DIASP").Total + _
                                    mCONCEPTOS("DIASR").Total + _
                                    mCONCEPTOS("DIASS").Total + _
                                     mCONCEPTOS("DIASJ").Total
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            ' The message carries the worker's key so the failing worker can be identified during
            ' a batch run.
            MessageBox.Show("c_SEPD_SeptimoDia (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '''<summary>
    '''___________________________________________________________________________________________________________
    '''___    NOMBRE    : c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    '''                   mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    '''___    FUNCION   : Calcula el concepto de Dias de ausentismo.
    '''___________________________________________________________________________________________________________
    '''</summary>
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A nonzero Cap1 or the Capturado flag selects the captured value. A captured
                    ' 0 is honoured only when Capturado is set; otherwise it falls back to the
                    ' worker's DiasAusentismo.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    '''<summary>
    '''___________________________________________________________________________________________________________
    '''___    NOMBRE    : c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    '''                   mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    '''___    FUNCION   : Calcula el concepto de Dias de Permiso Especial
    '''___________________________________________________________________________________________________________
    '''</summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' The absences come from the worker object as a DataTable. Every filter
                        ' below runs in memory against it.
                        Dim dtAusentismos As DataTable = mTRABAJADOR.GetAusentismos
                        Dim condicion As String
                        Dim total As Integer
                        ' When the worker has no absence table, total keeps its Integer default of
                        ' 0, so DPE is still written as 0.
                        If Not dtAusentismos Is Nothing Then
                            ' This is DataTable.Select syntax, with dates formatted as MM/dd/yyyy
                            ' inside # delimiters. Both period bounds are inclusive, and only type
                            ' 'PE' is counted.
                            condicion = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                            ' Each matching row counts as one day. Two rows for the same date are
                            ' counted twice.
                            total = dtAusentismos.Select(condicion).Length
                        End If
                        mCONCEPTOS.Item("DPE").Total = total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    '''<summary>
    '''___________________________________________________________________________________________________________
    '''___    NOMBRE    : c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    '''                   mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
    '''___    FUNCION   : Calcula el concepto de Dias de descanso.
    '''___________________________________________________________________________________________________________
    '''</summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Rest days come straight from the worker. Unlike DAUS and DINCAP, there is no
                ' captured override.
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same rule as DAUS: a nonzero Cap1 or the Capturado flag selects the captured
    ''' value, otherwise the worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then ' Si se capturaron dias de indisposicion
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
    ''' Builds PIMSP as the sum of eight parts from the dated rate row, the worker's risk rate and
    ''' the day totals. It also exposes two of the parts, PROIV and PROCV, as separate concepts.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim foundRows() As DataRow
                Dim foundRow As DataRow
                ' The base daily amount depends on the concept's AplicaUma flag: UMA_Diario when
                ' it is "SI", SalarioMinimoDf otherwise.
                Dim uma As Double = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Two thresholds are derived from the base: 25 times and 3 times. Example: a base
                ' of 100 gives 2500 and 300.
                Dim unoUMAS As Double = CDbl(uma * 25)
                Dim tresUMAS As Double = CDbl(uma * 3)
                ' The rate row is the most recent one with FECHA on or before the period's end.
                ' If no row matches, every rate stays 0 and only the
                ' work-risk part can be nonzero.
                foundRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                Dim Patronal As Double
                Dim Obrero As Double
                Dim mImporte As Double
                Dim Cuatropor100 As Double
                Dim Retiro As Double
                Dim InvyVida As Double
                Dim Guarderias As Double
                Dim InvyVidaSTope As Double
                Dim RetiroDos As Double
                Dim CesantiaVejez As Double
                Dim APINFONAVIT As Double
                ' Only the first row of the descending sort is used. retiro, cvp and APINF fall
                ' back to 0 when DBNull. The other columns are converted directly, so a DBNull
                ' there raises an error and lands in the Catch with nothing written.
                If foundRows.Length > 0 Then
                    foundRow = foundRows(0)
                    Patronal = foundRow("cfp")
                    Obrero = foundRow("cpp")
                    mImporte = foundRow("pdp")
                    Cuatropor100 = foundRow("crpp")
                    InvyVida = foundRow("ivp")
                    Guarderias = foundRow("guard")
                    InvyVidaSTope = foundRow("ivst")
                    Retiro = IIf(Not IsDBNull(foundRow("retiro")), foundRow("retiro"), 0)
                    CesantiaVejez = IIf(Not IsDBNull(foundRow("cvp")), foundRow("cvp"), 0)
                    APINFONAVIT = IIf(Not IsDBNull(foundRow("APINF")), foundRow("APINF"), 0)
                End If

                Dim mDiasBaseMensual As Double
                Dim mFaltas As Integer
                Dim IncapAccidenteMedico As Integer

                ' The absence count is the DAUS total, which c_SEPD_SeptimoDia may already have
                ' rebuilt.
                mFaltas = .Item("DAUS").Total
                ' Disability days combine DINCAP with the DIASM and DIAST day concepts.
                IncapAccidenteMedico = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total
                ' Base days add six day concepts, including SEPD from c_SEPD_SeptimoDia. Every
                ' part below scales by a day count derived from this sum.
                mDiasBaseMensual = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                ''Calculamos el Riesgo Patronal

                foundRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                Dim foundRwPAT As DataRow
                Dim RiesgoPatronal As Double
                ' The risk rate is read from the first row for this worker's Clave in
                ' gdtREgPATRONALES. With no row, the rate is 0 and _RT becomes 0.
                If foundRows.Length > 0 Then
                    foundRwPAT = foundRows(0)
                    RiesgoPatronal = foundRwPAT("RIESGO_TRABAJO")

                Else
                    RiesgoPatronal = 0
                End If


                Dim _CFP As Double
                ' This part is priced on the base daily amount, not on the worker's salary. It
                ' subtracts disability days but not absences. Example: base 100, 15 base days, 1
                ' disability day and a rate of 20 give 100 × 14 × 0.20 = 280.
                _CFP = uma * (mDiasBaseMensual - IncapAccidenteMedico) * (Patronal / 100)

                Dim _CPP As Double


                ' This part applies only to the integrated salary above three times the base.
                ' Example: salary 500 and base 100 give (500 − 300) × days × rate. A salary at or
                ' below 300 gives 0.
                If mTRABAJADOR.SueldoIntegrado > tresUMAS Then
                    _CPP = (mTRABAJADOR.SueldoIntegrado - tresUMAS) * (mDiasBaseMensual - IncapAccidenteMedico) * (Obrero / 100)
                Else
                    _CPP = 0
                End If

                ' Both of these parts use the integrated salary and subtract disability days but
                ' not absences. The pdp rate is held in mImporte.
                Dim _PRETIRO As Double = mTRABAJADOR.SueldoIntegrado * (mDiasBaseMensual - IncapAccidenteMedico) * (mImporte / 100)
                Dim _4porCien As Double = mTRABAJADOR.SueldoIntegrado * (mDiasBaseMensual - IncapAccidenteMedico) * (Cuatropor100 / 100)
                Dim _RT As Double

                ' From here on, the parts subtract both absences and disability days. Example: 15
                ' base days, 2 absences and 1 disability day leave 12 days.
                _RT = mTRABAJADOR.SueldoIntegrado * CDbl(mDiasBaseMensual - (mFaltas + IncapAccidenteMedico)) * (RiesgoPatronal / 100)

                Dim _IP As Double


                ' At or above 25 times the base, the daily amount is no longer the salary. It
                ' becomes the base times the row's ivst value, so the contribution stops growing
                ' with salary.
                If mTRABAJADOR.SueldoIntegrado >= unoUMAS Then
                    _IP = uma * CDbl(InvyVidaSTope) * CDbl(mDiasBaseMensual - (mFaltas + IncapAccidenteMedico)) * (InvyVida / 100)

                Else
                    _IP = mTRABAJADOR.SueldoIntegrado * CDbl(mDiasBaseMensual - (mFaltas + IncapAccidenteMedico)) * (InvyVida / 100)
                End If




                ' The guarderia part always uses the integrated salary, with no threshold.
                Dim _GUARDERIAS As Double = mTRABAJADOR.SueldoIntegrado * CDbl(mDiasBaseMensual - (mFaltas + IncapAccidenteMedico)) * (Guarderias / 100)
                Dim mCVVSTOPE As Double
                ' CesantiaVejez follows the same threshold rule as the invalidity part, again
                ' using ivst as the multiplier above 25 times the base.
                If mTRABAJADOR.SueldoIntegrado >= unoUMAS Then
                    mCVVSTOPE = uma * CDbl(InvyVidaSTope) * CDbl(mDiasBaseMensual - (mFaltas + IncapAccidenteMedico)) * (CesantiaVejez / 100)
                    RetiroDos = APINFONAVIT / 100

                Else
                    mCVVSTOPE = mTRABAJADOR.SueldoIntegrado * CDbl(mDiasBaseMensual - (mFaltas + IncapAccidenteMedico)) * (CesantiaVejez / 100)
                    RetiroDos = mTRABAJADOR.SueldoIntegrado
                    RetiroDos = APINFONAVIT / 100
                End If


                ' PROIV and PROCV receive exactly the amounts that are also included in PIMSP
                ' below. Summing all three concepts would count these two parts twice.
                .Item("PROIV").Total = _IP
                .Item("PROCV").Total = mCVVSTOPE

                ' Retiro and RetiroDos are not part of this sum.
                .Item("PIMSP").Total = _CFP + _CPP + _PRETIRO + _4porCien + _RT + _IP + _GUARDERIAS + mCVVSTOPE


            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Multiplies the integrated salary by 0.05 per base day minus absences. Disability days are
    ''' not subtracted. Example: salary 400, 15 base days and 1 absence give 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mDiasBaseMensual As Double
                Dim mFaltas As Integer

                mFaltas = .Item("DAUS").Total
                mDiasBaseMensual = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                .Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * CDbl(mDiasBaseMensual - mFaltas) * 0.05
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' DateDiff with Year counts calendar year boundaries crossed, not completed years.
                ' An entry on 31 Dec with a period ending 1 Jan gives 1 + 1 = 2.
                Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim foundRows() As DataRow
                Dim foundRow As DataRow
                Dim mImporte As Double
                ' The lookup is keyed by the trimmed TipoTrabajador and by antiguedad, compared as
                ' text. The first matching row is used. With no row, the provision is 0.
                foundRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If foundRows.Length > 0 Then
                    foundRow = foundRows(0)
                    ' The days come from dias_aguinaldo spread over 365 and applied to worked days
                    ' DNOM + DPEND + SEPD at the daily salary. Example: 15 days, 15 worked days
                    ' and a salary of 300 give 15/365 × 15 × 300 ≈ 184.93.
                    mImporte = (CInt(foundRow("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PROAG").Total = mImporte
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Performs the same lookup and formula as c_PROAG_PROVISION_AGUINALDO_, but writes the result
    ''' to AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim foundRows() As DataRow
                Dim foundRow As DataRow
                Dim mImporte As Double
                foundRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If foundRows.Length > 0 Then
                    foundRow = foundRows(0)
                    mImporte = (CInt(foundRow("dias_aguinaldo")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("AGUI").Total = mImporte
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same lookup as the aguinaldo provisions, but the day count comes from
    ''' dias_vacaciones.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim foundRows() As DataRow
                Dim foundRow As DataRow
                Dim mImporte As Double
                foundRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If foundRows.Length > 0 Then
                    foundRow = foundRows(0)
                    mImporte = (CInt(foundRow("dias_vacaciones")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario
                End If
                .Item("PVAC").Total = mImporte
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                Dim foundRows() As DataRow
                Dim foundRow As DataRow
                Dim mImporte As Double
                foundRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
                If foundRows.Length > 0 Then
                    foundRow = foundRows(0)
                    ' The vacation provision amount is also scaled by porcentaje_prima. Example:
                    ' 12 days, 15 worked days, a salary of 300 and 25 percent give 12/365 × 15 ×
                    ' 300 × 0.25 ≈ 36.99.
                    mImporte = (CInt(foundRow("dias_vacaciones")) / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + .Item("SEPD").Total) * mTRABAJADOR.SueldoDiario * (CDbl(foundRow("porcentaje_prima")) / 100)
                End If
                .Item("PROPV").Total = mImporte
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mImporte As Double
                Dim mFaltas As Integer
                mFaltas = .Item("DAUS").Total
                Dim mDiasBaseMensual As Double = .Item("DNOM").Total + .Item("SEPD").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                ' Works like the INFONAVIT provision, with a factor of 0.02: integrated salary
                ' times base days minus absences. Disability days are not subtracted.
                mImporte = mTRABAJADOR.SueldoIntegrado * CDbl(mDiasBaseMensual - mFaltas) * 0.02

                .Item("SAR").Total = mImporte
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function


    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' Both totals are zeroed first because the loop adds with +=. Without the reset, a
            ' second run would add onto the previous sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' A "P" concept counts toward PERC only if Totaliza is set. It is added to NOGR
                ' when its class is "AJUSTE", whatever Totaliza holds, so one concept can land in
                ' both.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += mCONCEPTO.Total ' Se modificó el 25-09-2013
            Next mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' DEDU is reset before summing for the same reason as PERC: the loop accumulates with
            ' +=.
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' Only "D" concepts marked Totaliza are added. TipoConcepto is trimmed, so
                ' trailing spaces in the code do not stop a match.
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
            Next mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
