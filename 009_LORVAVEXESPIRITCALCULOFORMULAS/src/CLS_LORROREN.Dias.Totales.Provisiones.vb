' Calculates a worker's day counts and provisions for one period, writing each result into the
' Total (and sometimes Cap1) of a concept in the shared CLS_COLLECTION_CONCEPTOS. The calculations
' feed one another through that collection: DNOM reads DVAC, SEPD and the absence concepts, SEPD
' reads DNOM and DVIG, and the provisions read DNOM, DPEND, DAUS and DINCAP, so each result
' depends on which calculations have already run. DAUS.Total is written by three of these methods,
' and the last one to run decides its value. Rates and lookup tables come from shared globals such
' as gPARAMS02, dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. Any exception is caught and
' shown in a message box, and totals already written before it are kept.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.Interfaces
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_LORROREN
Implements I_FORMULARIO

#Region "SUELDOS"

    '<TRANS nombre="Dias de nomina " clave="DNOM" categoria="SUELDOS" orden="1"  impuesto="GRAVADO" tipo="CALCULO"   captura="1">
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Chooses DNOM's Total by precedence: a captured DNOM first, then a captured DVIG, then
        ' the PagoVigencia = "SI" rule, and otherwise days worked less vacations and absences.
        ' Whatever branch runs, the result is clamped at 0 at the end.
        Dim xTRABAJADOR As CLS_TRABAJADORc, xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim diasAusentismos As Double = 0, diasNomina As Double = 0
        Dim diasImssEspeciales As Double = 0
        Try
            xTRABAJADOR = mTRABAJADOR : xCONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("DNOM").Capturado Then
                ' A captured DNOM also sets DVIG.Total, so DVIG matches the captured day count
                ' whatever it held before.
                xCONCEPTOS("DNOM").Total = xCONCEPTOS("DNOM").Cap1
                xCONCEPTOS("DVIG").Total = xCONCEPTOS("DNOM").Cap1
            ElseIf xCONCEPTOS("DVIG").Capturado Then
                ' DNOM takes DVIG's Total, which is set from DVIG.Cap1 only by
                ' c_DVIG_DiasTrabajados, so that method must already have run for the captured
                ' days to appear here.
                xCONCEPTOS("DNOM").Total = xCONCEPTOS("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                xCONCEPTOS("DNOM").Total = xTRABAJADOR.DiasTrabajados - xCONCEPTOS("DVAC").Total

                diasNomina = xCONCEPTOS("DNOM").Total
                ' diasAusentismos and diasImssEspeciales are still 0 in this branch, so the result
                ' is DiasTrabajados − DVAC + SEPD; e.g. 15 − 2 + 2 = 15.
                xCONCEPTOS("DNOM").Total = diasNomina - (diasAusentismos + diasImssEspeciales) + xCONCEPTOS("SEPD").Total
            Else
                ' Trace: DiasTrabajados 15 and SEPD 2.5 give 17.5; DVAC 3 and DIASC 0 leave 14.5;
                ' absence totals DINCAP 2 and DIASF 1 make DAUS 3, so DNOM ends at 11.5.
                diasNomina = xTRABAJADOR.DiasTrabajados + xCONCEPTOS("SEPD").Total
                diasAusentismos = xCONCEPTOS("DVAC").Total + xCONCEPTOS("DIASC").Total 
                diasImssEspeciales = xCONCEPTOS("DIASF").Total + xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total + xCONCEPTOS("DIASO").Total + xCONCEPTOS("DIASP").Total + xCONCEPTOS("DIASR").Total + xCONCEPTOS("DIASS").Total
                xCONCEPTOS("DNOM").Total = diasNomina - diasAusentismos
                ' This clamp runs before DAUS is subtracted; the clamp at the end of the method
                ' handles the result after that subtraction.
                If xCONCEPTOS("DNOM").Total < 0 Then xCONCEPTOS("DNOM").Total = 0
                ' Each of the eight absence concepts gets Cap1 set to its current Total, so Cap1
                ' mirrors the value used in the sums below.
                xCONCEPTOS("DIASF").Cap1 = xCONCEPTOS("DIASF").Total
                xCONCEPTOS("DINCAP").Cap1 = xCONCEPTOS("DINCAP").Total
                xCONCEPTOS("DIASM").Cap1 = xCONCEPTOS("DIASM").Total
                xCONCEPTOS("DIAST").Cap1 = xCONCEPTOS("DIAST").Total
                xCONCEPTOS("DIASO").Cap1 = xCONCEPTOS("DIASO").Total
                xCONCEPTOS("DIASP").Cap1 = xCONCEPTOS("DIASP").Total
                xCONCEPTOS("DIASR").Cap1 = xCONCEPTOS("DIASR").Total
                xCONCEPTOS("DIASS").Cap1 = xCONCEPTOS("DIASS").Total
                ' DAUS receives the sum of the same eight concepts in both Cap1 and Total,
                ' replacing any captured or worker-supplied value set by c_DAUS_DiasAusentismos.
                xCONCEPTOS("DAUS").Cap1 = xCONCEPTOS("DINCAP").Cap1 + xCONCEPTOS("DIASM").Cap1 + xCONCEPTOS("DIAST").Cap1 + xCONCEPTOS("DIASF").Cap1 + xCONCEPTOS("DIASO").Cap1 + xCONCEPTOS("DIASP").Cap1 + xCONCEPTOS("DIASR").Cap1 + xCONCEPTOS("DIASS").Cap1
                xCONCEPTOS("DAUS").Total = xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total + xCONCEPTOS("DIASF").Total + xCONCEPTOS("DIASO").Total + xCONCEPTOS("DIASP").Total + xCONCEPTOS("DIASR").Total + xCONCEPTOS("DIASS").Total
                xCONCEPTOS("DAUS").Total = xCONCEPTOS("DIASF").Total + xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total + xCONCEPTOS("DIASO").Total + xCONCEPTOS("DIASP").Total + xCONCEPTOS("DIASR").Total + xCONCEPTOS("DIASS").Total

                ' DNOM already excludes DVAC and DIASC here; this step removes the absence days as
                ' well.
                xCONCEPTOS("DNOM").Total = xCONCEPTOS("DNOM").Total - xCONCEPTOS("DAUS").Total
            End If
            ' This clamp covers every branch, captured ones included: a negative DNOM.Cap1 becomes
            ' 0 in DNOM.Total, while the DVIG.Total copied from it keeps the negative value.
            If xCONCEPTOS("DNOM").Total < 0 Then xCONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '</TRANS>

#End Region

#Region "PRESTACIONES"

    '<TRANS nombre="49 PREVISION SOCIAL " clave="49" categoria="PRESTACIONES" orden="53"  impuesto="GRAVADO" tipo="CALCULO"   captura="0">
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds the Totals of the concepts listed in gPARAMS02.ConceptosPrevisionSocial into 49,
        ' then stores in EX49 the part of 49 under a cap of the daily UMA_Diario or
        ' SalarioMinimoDf times the paid days (DNOM plus DPEND).
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xsQl As String
        Try
            Dim xParte1 As Integer
            Dim xTotal As Double
            xCONCEPTOS = mCONCEPTOS
            ' xParte1 is an Integer, so the Double day sum is rounded on assignment, halves to
            ' even: 14.5 days becomes 14, 15.5 becomes 16.
            xParte1 = xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total

            ' Decimal.Truncate drops the cents of the cap: a daily rate of 108.57 over 14 days
            ' gives 1519.98, truncated to 1519.
            xTotal = Decimal.Truncate(CDbl(IIf(mCONCEPTOS("49").AplicaUma = "SI", _
                                                      gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * xParte1)

            For Each xCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                xsQl = xCONCEPTO.Clave.Trim & ","
                ' The key plus a comma is searched as text, so every key in
                ' ConceptosPrevisionSocial, the last one included, must end with a comma. A comma
                ' is put before the list and before the key, so "9," is not found inside "49,".
                ' Only concepts of type "P" are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & xsQl) > 0 And xCONCEPTO.TipoConcepto.Trim = "P" Then
                    ' The loop adds onto whatever 49.Total already holds; nothing in this method
                    ' sets it to 0 first.
                    xCONCEPTOS("49").Total += xCONCEPTO.Total
                End If
            Next

            ' EX49 is the 49 total, capped at xTotal.
            xCONCEPTOS("EX49").Total = Math.Min(xCONCEPTOS("49").Total, xTotal)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    '</TRANS>

#End Region

#Region "DIAS"

    '<TRANS nombre="Dias de vacaciones " clave="DVAC" categoria="DIAS" orden="1"  impuesto="GRAVADO" tipo="CALCULO"   captura="1">
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' DVAC takes Cap1 only when it is flagged Capturado and nonzero; otherwise the worker's
        ' DiasVacaciones is used only when positive. In the cases that fail both tests (captured
        ' 0, or no positive vacation days) DVAC.Total is left as it was.
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim xDiasVacaciones As Integer

            xTRABAJADOR = mTRABAJADOR
            xCONCEPTOS = mCONCEPTOS

            If xCONCEPTOS("DVAC").Capturado Then
                If xCONCEPTOS("DVAC").Cap1 <> 0 Then
                    xCONCEPTOS("DVAC").Total = xCONCEPTOS("DVAC").Cap1
                End If
            Else
                xDiasVacaciones = xTRABAJADOR.DiasVacaciones
                If xDiasVacaciones > 0 Then
                    xCONCEPTOS("DVAC").Total = xDiasVacaciones
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '</TRANS>

    '<TRANS nombre="Dias de vigencia " clave="DVIG" categoria="DIAS" orden="2"  impuesto="GRAVADO" tipo="CALCULO"   captura="1">
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets DVIG: a captured Cap1 is used as is; otherwise it is days worked less DVAC, DIASC
        ' and DPXP, with the PagoVigencia = "NO" adjustments for periods whose Categoria starts
        ' with "Q", then clamped at 0.
        Dim xTRABAJADOR As CLS_TRABAJADORc, xPERIODO As CLS_PERIODO, xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xDiasVacaciones As Double = 0, xDiasInjustificados As Double = 0
        Try
            xTRABAJADOR = mTRABAJADOR : xPERIODO = mPERIODO : xCONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("DVIG").Capturado Then
                xCONCEPTOS("DVIG").Total = xCONCEPTOS("DVIG").Cap1
            Else
                xDiasVacaciones = xCONCEPTOS("DVAC").Total + xCONCEPTOS("DIASC").Total + xCONCEPTOS("DPXP").Total 'Vacaciones disfrutadas+Permiso Sin Goce + Vacaciones por Pagar
                ' Unlike the DNOM absence sum, this sum leaves out DINCAP, DIASM and DIAST; it is
                ' only compared against days worked and never subtracted.
                xDiasInjustificados = xCONCEPTOS("DIASF").Total + xCONCEPTOS("DIASO").Total + xCONCEPTOS("DIASP").Total + xCONCEPTOS("DIASR").Total + xCONCEPTOS("DIASS").Total
                xCONCEPTOS("DVIG").Total = xTRABAJADOR.DiasTrabajados - xDiasVacaciones
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' When these absences alone exceed the days worked, the vacation subtraction
                    ' is dropped and DVIG becomes the full DiasTrabajados.
                    If Mid$(xPERIODO.Categoria, 1, 1) = "Q" And xDiasInjustificados > xTRABAJADOR.DiasTrabajados Then xCONCEPTOS("DVIG").Total = xTRABAJADOR.DiasTrabajados
                    ' Caps DVIG at 15 for a month-end "Q" period when the worker's CategoriaFactor
                    ' is "C" and gPARAMS02.PagoConfianza is set; e.g. 16 days worked and no
                    ' vacations give 16, stored as 15. It runs after the previous rule, so a value
                    ' that rule restored can be capped too.
                    If Mid$(xPERIODO.Categoria, 1, 1) = "Q" And xTRABAJADOR.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza And xPERIODO.IsMesFin And xCONCEPTOS("DVIG").Total > 15 Then xCONCEPTOS("DVIG").Total = 15
                End If
                ' The clamp applies only to the calculated branch; a captured negative Cap1 is
                ' kept.
                If xCONCEPTOS("DVIG").Total < 0 Then xCONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '</TRANS>

    '<TRANS nombre="Septimo dia " clave="SEPD" categoria="DIAS" orden="3"  impuesto="GRAVADO" tipo="CALCULO"   captura="1">
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' SEPD is one sixth of the days: Cap1 from DNOM.Total and Total from DVIG.Total, and both
        ' lines run for every PagoVigencia value; 12 DVIG days give a Total of 2. DNOM in turn
        ' adds SEPD.Total, so each of the two reads whatever value the other held when it ran.
        Dim xTRABAJADOR As CLS_TRABAJADORc, xPERIODO As CLS_PERIODO, xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xSeptimoDiaCap
        Try
            xTRABAJADOR = mTRABAJADOR : xPERIODO = mPERIODO : xCONCEPTOS = mCONCEPTOS
            If gPARAMS02.PagoVigencia = "NO" Then
                xSeptimoDiaCap = xCONCEPTOS("DNOM").Total / 6
            Else
                xSeptimoDiaCap = xCONCEPTOS("DVIG").Total / 6
            End If
            xCONCEPTOS("SEPD").Cap1 = xCONCEPTOS("DNOM").Total / 6
            xCONCEPTOS("SEPD").Total = xCONCEPTOS("DVIG").Total / 6
            ' Periods of 7 days get no SEPD at all, in either Cap1 or Total.
            If xPERIODO.Dias = 7 Then
                xCONCEPTOS("SEPD").Cap1 = 0
                xCONCEPTOS("SEPD").Total = 0
            End If
            ' This overwrites whatever DAUS held, so DAUS ends with the value from whichever
            ' calculation runs last. Every PagoVigencia value gives the same sum of absence
            ' days.
            xCONCEPTOS("DAUS").Total = xCONCEPTOS("DIASF").Total + xCONCEPTOS("DINCAP").Total + xCONCEPTOS("DIASM").Total + xCONCEPTOS("DIAST").Total + xCONCEPTOS("DIASO").Total + xCONCEPTOS("DIASP").Total + xCONCEPTOS("DIASR").Total + xCONCEPTOS("DIASS").Total
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & xTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '</TRANS>

    

    '<TRANS nombre="Dias de ausentismo " clave="DAUS" categoria="DIAS" orden="0"  impuesto="GRAVADO" tipo="CALCULO"   captura="1">
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A nonzero Cap1 is used even without the Capturado flag, and the flag alone makes a 0
        ' Cap1 win; only when neither holds does the worker's DiasAusentismo apply.
        ' c_DNOM_DiasDeNomina and c_SEPD_SeptimoDia overwrite this Total with their own sum of
        ' eight absence concepts if they run after it.
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            xTRABAJADOR = mTRABAJADOR : xCONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("DAUS").Cap1 <> 0 Or xCONCEPTOS("DAUS").Capturado = True Then
                xCONCEPTOS("DAUS").Total = xCONCEPTOS("DAUS").Cap1
            Else
                xCONCEPTOS("DAUS").Total = xTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    '</TRANS>

    '<TRANS nombre="Dias permiso especial por Palabra de Honor " clave="DPE" categoria="DIAS" orden="0"  impuesto="GRAVADO" tipo="CALCULO"   captura="0">
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Counts the worker's absence rows of type 'PE' dated within the period, both ends
        ' included; each row counts as one day, so two 'PE' rows on the same date count twice.
        ' With no absence table, xDias stays 0 and DPE.Total is set to 0.
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim xPERIODO As CLS_PERIODO
            Dim xAUSENTISMOS As Data.DataTable
            Dim xSQL As String
            Dim xDias As Integer
            xTRABAJADOR = mTRABAJADOR : xCONCEPTOS = mCONCEPTOS : xPERIODO = mPERIODO 
            xAUSENTISMOS = xTRABAJADOR.GetAusentismos
            If Not xAUSENTISMOS Is Nothing Then
                ' The filter is a DataTable.Select expression, where date literals go between #
                ' signs in month/day/year order.
                xSQL = "(fecha_ausentismo>=#" & Format(xPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND " & _
                                        "(fecha_ausentismo<=#" & Format(xPERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & _
                                        " AND (tipo_ausentismo IN ('PE'))"
                xDias = xAUSENTISMOS.Select(xSQL).Length
            End If
            xCONCEPTOS("DPE").Total = xDias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    '</TRANS>

    '<TRANS nombre="Dias de descanso " clave="DDESC" categoria="DIAS" orden="0"  impuesto="GRAVADO" tipo="CALCULO"   captura="0">


    '/********************************************Asignando el total del día de descanso********************************************
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' DDESC has no captured override; it always takes the worker's DiasDescanso.
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    '</TRANS>

    '<TRANS nombre="Dias de incapacidad " clave="DINCAP" categoria="DIAS" orden="0"  impuesto="GRAVADO" tipo="CALCULO"   captura="1">
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same precedence as DAUS: a nonzero Cap1 or the Capturado flag uses Cap1, otherwise the
        ' worker's DiasIncapacidad. DINCAP feeds DNOM, the DAUS sums and the day counts in PIMSP.
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            xCONCEPTOS = mCONCEPTOS
            If xCONCEPTOS("DINCAP").Cap1 <> 0 Or xCONCEPTOS("DINCAP").Capturado = True Then
                xCONCEPTOS("DINCAP").Total = xCONCEPTOS("DINCAP").Cap1
            Else
                xCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    '</TRANS>

#End Region

#Region "PROVISIONES"

    '<TRANS nombre="Provision IMSS " clave="PIMSP" categoria="PROVISIONES" orden="41"  impuesto="GRAVADO" tipo="CALCULO"   captura="0">
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds PIMSP from eight parts, each a daily base times a day count times a percentage
        ' rate; PROIV and PROCV also keep two of these parts on their own.
        Try
            Dim xPERIODO As CLS_PERIODO, xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim xSQL As String, xRows() As DataRow, xRow As DataRow
            Dim xSalarioMinimo As Double
            Dim xTopeMinimo As Double
            Dim xTopeMinimoX25 As Double
            Dim xEnfermedadMaternidad As Double = 0
            Dim xEnfermedadMaternidad2 As Double = 0
            Dim xEnfermedadMaternidad3 As Double = 0
            Dim xEnfermedadMaternidad4 As Double = 0
            Dim xInvalidezVidaCuotaFija As Double = 0
            Dim xInvalidezVidaCuotaFijaPatronal As Double = 0
            Dim xGuarderias As Double = 0
            Dim xRetiro As Double = 0
            Dim xCesantiaVejezPatronal As Double = 0
            Dim xProvisionInvalVidaPatronal As Double = 0
            Dim xProvision2PorcGuarderia As Double
            Dim xDiasIMSSAusentismos As Integer
            Dim xDiasIMSSIncapacidad As Integer


            ' xDiasImssAusentismoDesc stays 0 in this method, so every day count below is Dias
            ' less incapacity, or Dias less incapacity and the other absences.
            Dim xDiasImssAusentismoDesc As Integer = 0
            Dim xDiasMes As Integer

            xPERIODO = mPERIODO : xCONCEPTOS = mCONCEPTOS
            ' Every base below uses this single daily figure: UMA_Diario when concept PIMSP has
            ' AplicaUma = "SI", else SalarioMinimoDf.
            xSalarioMinimo = IIf(xCONCEPTOS("PIMSP").AplicaUma = "SI",
                                 gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' xTopeMinimo (3 times the base) limits xImporte2 to the salary above it, and
            ' xTopeMinimoX25 (25 times) switches the ivp and cvp parts to a base built from
            ' xSalarioMinimo.
            xTopeMinimoX25 = xSalarioMinimo * 25
            xTopeMinimo = xSalarioMinimo * 3
            xDiasMes = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))

            '/************************************************Obteniendo los Porcentajes de IMSS************************************************
            xRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            ' Rates come from the newest dbPORCIMSS row dated on or before the period's end. With no row
            ' every rate stays 0, and only the xImporte5 part, whose rate comes from the worker's
            ' registration row, can be nonzero.
            If xRows.Length > 0 Then
                xRow = xRows(0)
                xEnfermedadMaternidad = CDbl(xRow("cfp"))
                xEnfermedadMaternidad2 = CDbl(xRow("cpp"))
                xEnfermedadMaternidad3 = CDbl(xRow("pdp"))
                xEnfermedadMaternidad4 = CDbl(xRow("crpp"))
                xInvalidezVidaCuotaFija = CDbl(xRow("ivp"))
                xGuarderias = CDbl(xRow("guard"))
                xInvalidezVidaCuotaFijaPatronal = CDbl(xRow("ivst"))
                xRetiro = CDbl(IIf(IsDBNull(xRow("retiro")) = False, xRow("retiro"), 0))
                xCesantiaVejezPatronal = CDbl(IIf(IsDBNull(xRow("cvp")) = False, xRow("cvp"), 0))
                xProvisionInvalVidaPatronal = CDbl(IIf(IsDBNull(xRow("APINF")) = False, xRow("APINF"), 0))
            End If
            '/******************************************FIN, Obteniendo los Porcentajes de IMSS******************************************

            xDiasIMSSAusentismos = xCONCEPTOS("DAUS").Total - xCONCEPTOS("DINCAP").Total
            ' Incapacity days are kept apart from the other absences computed just above as DAUS
            ' less DINCAP, because the DAUS sums in DNOM and SEPD include DINCAP. Both counts are
            ' Integers, so fractional totals round to whole days, halves to even.
            xDiasIMSSIncapacidad = xCONCEPTOS("DINCAP").Total

            ' The RIESGO_TRABAJO rate comes from the first gdtREgPATRONALES row for this worker's
            ' Clave; without one the rate is 0 and so is xImporte5.
            xSQL = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
            xRows = gdtREgPATRONALES.Select(xSQL)
            If xRows.Length > 0 Then
                xRow = xRows(0)
                xProvision2PorcGuarderia = CDbl(xRow("RIESGO_TRABAJO"))
            Else
                xProvision2PorcGuarderia = 0
            End If

            Dim xImporte1 As Double, xImporte2 As Double, xImporte3 As Double, xImporte4 As Double, xImporte5 As Double, xImporte6 As Double, xInvestigadorImporte1 As Double, xImporte5Investigador As Double
            Dim xImporte7 As Double, xImporte8 As Double, xImporte4Investigador As Double, xImporte7Investigador As Double, xImporte8Investigador As Double

            ' xImporte1 applies the cfp rate to the base figure only, over the period's days less
            ' incapacity days.
            xImporte1 = xSalarioMinimo * (xPERIODO.Dias + xDiasImssAusentismoDesc - xDiasIMSSIncapacidad) * (xEnfermedadMaternidad / 100)
            ' xImporte2 applies only to the salary above 3 times the base: with a base of 100,
            ' SueldoIntegrado 500, 15 days and a cpp rate of 1.1, it is (500 − 300) × 15 × 0.011 =
            ' 33.
            If mTRABAJADOR.SueldoIntegrado > xTopeMinimo Then
                xImporte2 = (mTRABAJADOR.SueldoIntegrado - xTopeMinimo) * (xPERIODO.Dias + xDiasImssAusentismoDesc - xDiasIMSSIncapacidad) * (xEnfermedadMaternidad2 / 100)
            Else
                xImporte2 = 0
            End If
            ' xImporte3 and xImporte4 apply pdp and crpp to the full SueldoIntegrado over the same
            ' days.
            xImporte3 = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xDiasImssAusentismoDesc - xDiasIMSSIncapacidad) * (xEnfermedadMaternidad3 / 100)
            xImporte4 = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xDiasImssAusentismoDesc - xDiasIMSSIncapacidad) * (xEnfermedadMaternidad4 / 100)
            ' From here on the day count also removes the non-incapacity absences; nothing clamps
            ' it, so absences beyond Dias make these parts negative.
            xImporte5 = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xDiasImssAusentismoDesc - (xDiasIMSSIncapacidad + xDiasIMSSAusentismos)) * (xProvision2PorcGuarderia / 100)

            ' At or above 25 times the base, the ivp part uses the base times the ivst value
            ' instead of the salary; below it, the salary itself.
            If mTRABAJADOR.SueldoIntegrado >= xTopeMinimoX25 Then '-----------INVESTIGADOR 25 SMDF
                xInvestigadorImporte1 = xSalarioMinimo * xInvalidezVidaCuotaFijaPatronal * (xPERIODO.Dias - (xDiasIMSSIncapacidad + xDiasIMSSAusentismos)) * (xInvalidezVidaCuotaFija / 100)
            Else
                xInvestigadorImporte1 = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xDiasImssAusentismoDesc - (xDiasIMSSIncapacidad + xDiasIMSSAusentismos)) * (xInvalidezVidaCuotaFija / 100)
            End If

            ' xImporte6 applies the guard rate to the salary over the absence-adjusted days, with
            ' no threshold.
            xImporte6 = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xDiasImssAusentismoDesc - (xDiasIMSSIncapacidad + xDiasIMSSAusentismos)) * (xGuarderias / 100)
            ' The cvp part switches bases at the same 25-times threshold as the ivp part.
            If mTRABAJADOR.SueldoIntegrado >= xTopeMinimoX25 Then '-----------INVESTIGADOR 25 SMDF
                xImporte5Investigador = xSalarioMinimo * xInvalidezVidaCuotaFijaPatronal * (xPERIODO.Dias + xDiasImssAusentismoDesc - (xDiasIMSSIncapacidad + xDiasIMSSAusentismos)) * (xCesantiaVejezPatronal / 100)
                xImporte4Investigador = xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total * (xProvisionInvalVidaPatronal / 100)
                xImporte7Investigador = 0
            Else
                xImporte5Investigador = mTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xDiasImssAusentismoDesc - (xDiasIMSSIncapacidad + xDiasIMSSAusentismos)) * ((xCesantiaVejezPatronal / 100))
                xImporte4Investigador = mTRABAJADOR.SueldoIntegrado
                xImporte7Investigador = xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total * (xProvisionInvalVidaPatronal / 100)
                xImporte7 = 0 : xImporte8Investigador = 0 : xImporte8 = 0
            End If

            ' PROIV and PROCV receive the ivp and cvp parts, which are also included in the PIMSP
            ' sum.
            xCONCEPTOS("PROIV").Total = xInvestigadorImporte1
            xCONCEPTOS("PROCV").Total = xImporte5Investigador
            ' PIMSP sums eight parts: xImporte1 to xImporte6, xInvestigadorImporte1 and
            ' xImporte5Investigador.
            xCONCEPTOS("PIMSP").Total = xImporte1 + xImporte2 + xImporte3 + xImporte4 + xImporte5 + xInvestigadorImporte1 + xImporte6 + xImporte5Investigador


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    '</TRANS>

    '<TRANS nombre="Provision Infonavit" clave="PINFP" categoria="PROVISIONES" orden="43"  impuesto="GRAVADO" tipo="CALCULO"   captura="0">
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Provisions 5% of SueldoIntegrado for the period's days plus an optional extra day, less
        ' all DAUS days; e.g. salary 400, 15 days, extra day 1 and DAUS 2 give 400 × 14 × 0.05 =
        ' 280.
        Try
            Dim xTRABAJADOR As CLS_TRABAJADORc, xCONCEPTOS As CLS_COLLECTION_CONCEPTOS, xPERIODO As CLS_PERIODO
            xTRABAJADOR = mTRABAJADOR : xCONCEPTOS = mCONCEPTOS : xPERIODO = mPERIODO
            Dim xDiasMes As Integer
            Dim xDiasImssAusentismoDesc As Integer = 0
            Dim xDiasAusentismosImss As Integer

            ' The extra day applies only when the month of FechaInicial has 31 days, Categoria
            ' starts with "Q", the period ends the month, TipoTrabajador starts with "C" and
            ' gPARAMS02.PagoConfianza is set; all five must hold.
            xDiasMes = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
            If xDiasMes = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                xDiasImssAusentismoDesc = 1 'gentileza por 31 días
            End If
            ' DAUS here is used whole, incapacity included, unlike PIMSP, which handles DINCAP
            ' separately. It is an Integer, so fractional totals round to whole days.
            xDiasAusentismosImss = xCONCEPTOS("DAUS").Total
            xCONCEPTOS("PINFP").Total = xTRABAJADOR.SueldoIntegrado * (xPERIODO.Dias + xDiasImssAusentismoDesc - xDiasAusentismosImss) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    '</TRANS>

    '<TRANS nombre="Provision Aguinaldo" clave="PROAG" categoria="PROVISIONES" orden="44"  impuesto="GRAVADO" tipo="CALCULO"   captura="0">
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Provisions PROAG as the row's dias_aguinaldo spread over 365 days, times paid days (DNOM
        ' plus DPEND), times SueldoDiario.
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim xSQL As String, xRows() As DataRow, xRow As DataRow
            Dim xDiasAguinaldo As Double = 0
            Dim xAntiguedad As Integer
            xCONCEPTOS = mCONCEPTOS

            ' Completed years of service, and the +1 makes the first year 1.
            xAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The row is matched by worker type and by years of service compared as text, so a
            ' number of years with no row in dbTIPOSINTEGRACION gives 0.
            xSQL = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xAntiguedad & "'"
            xRows = dbTIPOSINTEGRACION.Select(xSQL)
            If xRows.Length > 0 Then
                xRow = xRows(0)
                ' e.g. 15 dias_aguinaldo, 15 paid days and SueldoDiario 300 give 15 / 365 × 15 ×
                ' 300 = 184.93.
                xDiasAguinaldo = (CInt(xRow("dias_aguinaldo")) / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            Else
                xDiasAguinaldo = 0
            End If

            xCONCEPTOS("PROAG").Total = xDiasAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    '</TRANS>

    '<TRANS nombre="TOTAL DE PROVISIONES MES" clave="AGUI" categoria="0" orden="61"  impuesto="GRAVADO" tipo="CALCULO"   captura="0">
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same provision as PROAG but written to AGUI, with the paid days raised by the extra day
        ' under the same five conditions as PINFP.
        Try
            Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS, xTRABAJADOR As CLS_TRABAJADORc, xPERIODO As CLS_PERIODO
            Dim xSQL As String, xRows() As DataRow, xRow As DataRow
            Dim xDiasAguinaldo As Double
            Dim xAntiguedad As Integer
            xCONCEPTOS = mCONCEPTOS : xTRABAJADOR = mTRABAJADOR : xPERIODO = mPERIODO
            Dim xDiasMes As Integer
            Dim xDiasImssAusentismoDesc As Integer = 0

            xDiasMes = DateTime.DaysInMonth(Year(xPERIODO.FechaInicial), Month(xPERIODO.FechaInicial))
            If xDiasMes = 31 And Mid(xPERIODO.Categoria, 1, 1) = "Q" And xPERIODO.IsMesFin And Mid(xTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                xDiasImssAusentismoDesc = 1 'gentileza por 31 días
            End If
            xAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            xSQL = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & xAntiguedad & "'"
            xRows = dbTIPOSINTEGRACION.Select(xSQL)
            If xRows.Length > 0 Then
                xRow = xRows(0)
                ' With the extra day, the PROAG example becomes 15 / 365 × 16 × 300 = 197.26.
                xDiasAguinaldo = (CInt(xRow("dias_aguinaldo")) / 365) * (xCONCEPTOS("DNOM").Total + xCONCEPTOS("DPEND").Total + xDiasImssAusentismoDesc) * mTRABAJADOR.SueldoDiario
            Else
                xDiasAguinaldo = 0
            End If

            xCONCEPTOS("AGUI").Total = xDiasAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    '</TRANS>

#End Region

End Class
