' Computes one worker's day counts for one payroll period (payroll days, days worked, vacation,
' seventh day, absence, incapacity, rest and special-permission days) and the employer provisions
' built from them: the social-welfare exempt share, social security, housing fund and year-end
' bonus. All methods share one concept collection keyed by code, reading and writing each
' concept's Total and Cap1, so a method's result depends on which other methods have already
' filled the totals it reads. Global settings in gPARAMS02 (PagoVigencia, UMA or minimum wage, the
' welfare concept list) steer the branches. A concept marked Capturado, or one with a nonzero
' Cap1, usually overrides the computed value. Each method catches its own exceptions and shows
' them in a message box, so totals already written before the error stay in place.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports ZALBENO
Imports MINETRA.PROCNOM.BASENOMINA.ENTIDADES
Imports MINETRA.PROCNOM.BASENOMINA.LOGICA
Imports MINETRA.PROCNOM.BASENOMINA.UI
Imports MINETRA.PROCNOM.BASENOMINA
Imports MINETRA.PROCNOM.LOGICA.FUNCIONES
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DNOM (payable days) from worked days, the SEPD total and the vacation and leave totals,
    ''' then stores the per-type absence values that later steps read.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc 'DDESCANSO
        Dim oPeriodo As CLS_PERIODO
        Dim dDiasFalta As Double = 0
        Dim dDiasAusentismos As Double = 0
        Dim DNOM As Double = 0
        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS
            ' A captured DNOM wins outright and is also copied into DVIG, so no computed day count
            ' is used for this worker.
            If oConceptos("DNOM").Capturado = True Then
                oConceptos("DNOM").Total = oConceptos("DNOM").Cap1
                oConceptos("DVIG").Total = oConceptos("DNOM").Cap1
            Else
                ' When PagoVigencia is "SI", worked days minus vacation gives the base. dDiasFalta
                ' and dDiasAusentismos are still zero at this point, so the second step only adds
                ' the SEPD total; for example 15 worked, 2 vacation and SEPD 2 gives 15.
                If gPARAMS02.PagoVigencia = "SI" Then
                    oConceptos("DNOM").Total = oTrabajador.DiasTrabajados - oConceptos("DVAC").Total
                    DNOM = oConceptos("DNOM").Total
                    oConceptos("DNOM").Total = DNOM - (dDiasFalta + dDiasAusentismos) + oConceptos("SEPD").Total
                Else
                    ' Payroll type "1" with DVIG above 6 outside year end starts from a fixed 6
                    ' days plus SEPD, for example 6 + 1 = 7. Any other case starts from worked
                    ' days plus SEPD.
                    If oTrabajador.ClaveTipoNomina.Trim() = "1" And oConceptos("DVIG").Total > 6 And oPeriodo.IsAnioFin = False Then
                        DNOM = 6 + oConceptos("SEPD").Total
                    Else
                        DNOM = oTrabajador.DiasTrabajados() + oConceptos("SEPD").Total
                    End If
                    ' Only vacation (DVAC) and DIASC are subtracted from DNOM. In the 7-day
                    ' example, 2 vacation days leave 5.
                    dDiasFalta = oConceptos("DVAC").Total + oConceptos("DIASC").Total
                    dDiasAusentismos = oConceptos("DIASF").Total + oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total +
                                        oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
                    oConceptos("DNOM").Total = DNOM - dDiasFalta
                    ' Type "1" outside year end never pays more than 6 days, so a result of 7.5
                    ' becomes 6.
                    If oTrabajador.ClaveTipoNomina.Trim() = "1" And oConceptos("DNOM").Total > 6 And oPeriodo.IsAnioFin = False Then
                        oConceptos("DNOM").Total = 6
                    End If
                    ' A negative result, for example vacation exceeding worked days, is floored at
                    ' 0.
                    If oConceptos("DNOM").Total < 0 Then oConceptos("DNOM").Total = 0
                    '---AUSENTISMOS----
                    oConceptos("DIASF").Cap1 = oConceptos("DIASF").Total
                    ' Copies each absence total into Cap1 as it stands now, so later changes to
                    ' Total leave these copies unchanged.
                    oConceptos("DINCAP").Cap1 = oConceptos("DINCAP").Total
                    oConceptos("DIASM").Cap1 = oConceptos("DIASM").Total
                    oConceptos("DIAST").Cap1 = oConceptos("DIAST").Total
                    oConceptos("DIASO").Cap1 = oConceptos("DIASO").Total
                    oConceptos("DIASP").Cap1 = oConceptos("DIASP").Total
                    oConceptos("DIASR").Cap1 = oConceptos("DIASR").Total
                    oConceptos("DIASS").Cap1 = oConceptos("DIASS").Total
                    ' The Cap1 sum covers five of the absence kinds and leaves out DINCAP, DIASM
                    ' and DIAST.
                    oConceptos("DAUS").Cap1 = oConceptos("DIASF").Cap1 + oConceptos("DIASO").Cap1 + oConceptos("DIASP").Cap1 +
                                              oConceptos("DIASR").Cap1 + oConceptos("DIASS").Cap1
                    oConceptos("DAUS").Total = oConceptos("DIASF").Total + oConceptos("DIASO").Total + oConceptos("DIASP").Total +
                                               oConceptos("DIASR").Total + oConceptos("DIASS").Total
                    ' The final DAUS total adds all eight absence kinds, incapacity included.
                    oConceptos("DAUS").Total = oConceptos("DIASF").Total + oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total +
                                               oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
                End If
                If oConceptos("DNOM").Total < 0 Then oConceptos("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTrabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the listed welfare concepts into concept 49 and splits the result into an exempt part,
    ''' capped at a daily UMA or minimum-wage amount times the paid days, and a taxable part.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Assigning the Double sum to an Integer rounds it to the nearest whole number, with
            ' halves going to the even number, so 7.5 days becomes 8 and 6.5 becomes 6.
            Dim NUMEROVECES As Integer = oCONCEPTOS.Item("DNOM").Total + oCONCEPTOS.Item("DPEND").Total
            ' The AplicaUma flag on concept 49 selects the daily base. For example, a base of 100
            ' times 7 days gives a cap of 700.
            Dim dTOPE_PREVISION_SOCIAL As Double = CDbl(IIf(oCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf())) * NUMEROVECES
            Dim dEX49 As Double
            Dim item As Object
            ' Decimal.Truncate drops the cents from the cap, so 700.90 becomes 700.
            dTOPE_PREVISION_SOCIAL = CDbl(Decimal.Truncate(CDec(dTOPE_PREVISION_SOCIAL)))
            Dim LISTA As String
            LISTA = gPARAMS02.ConceptosPrevisionSocial
            ' Each code in the comma-separated list is trimmed and its total added onto whatever
            ' 49 already holds, so running this twice on the same collection counts the amounts
            ' twice. A code missing from the collection raises an error and stops the loop.
            For Each item In LISTA.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                oCONCEPTOS.Item("49").Total += oCONCEPTOS.Item(CStr(item).Trim()).Total
            Next
            ' The exempt amount is the smaller of the 49 total and the cap. With a total of 900
            ' and a cap of 700, EX49 is 700.
            dEX49 = IIf(oCONCEPTOS.Item("49").Total <= dTOPE_PREVISION_SOCIAL, oCONCEPTOS.Item("49").Total, dTOPE_PREVISION_SOCIAL)
            oCONCEPTOS.Item("EX49").Total = dEX49
            oCONCEPTOS.Item("EXEN").Total += oCONCEPTOS.Item("EX49").Total
            ' Only the amount above the cap is added to PGR1, which is 200 in the example; EXEN
            ' receives the 700.
            oCONCEPTOS.Item("PGR1").Total += oCONCEPTOS.Item("49").Total - oCONCEPTOS.Item("EX49").Total
            oCONCEPTOS.Item("49").Exento = dEX49
            ' Gravado is the remainder after the exempt part, so Exento plus Gravado always equals
            ' the 49 total.
            oCONCEPTOS.Item("49").Gravado = oCONCEPTOS.Item("49").Total - oCONCEPTOS.Item("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DVAC from a captured value or from the worker's vacation days.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dDias As Integer
            ' A captured DVAC with Cap1 equal to 0 leaves Total at its prior value instead of
            ' clearing it.
            If oConceptos("DVAC").Capturado Then
                If oConceptos("DVAC").Cap1 <> 0 Then
                    oConceptos("DVAC").Total = oConceptos("DVAC").Cap1
                End If
            Else
                ' Vacation days are held in an Integer and written only when positive, so zero or
                ' negative days leave DVAC untouched.
                dDias = oTrabajador.DiasVacaciones
                If dDias > 0 Then
                    oConceptos("DVAC").Total = dDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG (days worked) as worked days minus vacation, DIASC, rest days and DPXP, with a
    ''' fixed value for long absences.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oTrabajador As CLS_TRABAJADORc 'DDESCANSO
        Dim oPeriodo As CLS_PERIODO
        Dim dDiasFaltas As Double = 0
        Dim dAusentismos As Double = 0
        Try
            oTrabajador = mTRABAJADOR
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS
            If oConceptos("DVIG").Capturado Then
                oConceptos("DVIG").Total = oConceptos("DVIG").Cap1
            Else
                ' DVIG subtracts rest days (DDESC) and DPXP as well, which DNOM does not.
                dDiasFaltas = oConceptos("DVAC").Total + oConceptos("DIASC").Total + oConceptos("DDESC").Total + oConceptos("DPXP").Total
                dAusentismos = oConceptos("DIASF").Total + oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total +
                                 oConceptos("DIASO").Total + oConceptos("DIASP").Total + oConceptos("DIASR").Total + oConceptos("DIASS").Total
                ' For example, 15 worked days minus 2 vacation and 2 rest days gives 11.
                oConceptos("DVIG").Total = oTrabajador.DiasTrabajados - dDiasFaltas
                If oTrabajador.ClaveTipoNomina.Trim() = "1" And oConceptos("DVIG").Total > 6 And oPeriodo.IsAnioFin = False Then
                End If
                ' The only case that changes DVIG here is PagoVigencia "NO" with payroll type "2"
                ' and 15 or more absence days. Then DVIG becomes exactly 15.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Not (oTrabajador.ClaveTipoNomina.Trim() = "1" And dAusentismos >= 6 And oPeriodo.IsAnioFin = False) Then
                        If oTrabajador.ClaveTipoNomina.Trim() = "2" And dAusentismos >= 15 Then
                            oConceptos("DVIG").Total = 15
                        End If
                    End If
                End If
                ' Negative results, for example deductions exceeding worked days, are floored at
                ' 0.
                If oConceptos("DVIG").Total < 0 Then oConceptos("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTrabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives seventh-day values from DNOM and DVIG and, under PagoVigencia "NO" with fewer than 7
    ''' absence days, scales each absence count up for its share of the rest day.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTrabajador As CLS_TRABAJADORc
        Try
            oTrabajador = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' One seventh-day unit is earned per 6 days: Cap1 uses DNOM and Total uses DVIG, so 6
            ' days gives 1 and 9 days gives 1.5.
            oConceptos("SEPD").Cap1 = oConceptos("DNOM").Total / 6
            oConceptos("SEPD").Total = oConceptos("DVIG").Total / 6
            ' Each absence count of at least 1 is multiplied by 1.1666, so 2 days becomes 2.3332.
            ' A count below 1, such as 0.5, becomes 0. DINCAP is not scaled.
            If gPARAMS02.PagoVigencia = "NO" And oConceptos("DAUS").Total < 7 Then
                oConceptos.Item("DIASF").Total = IIf(oConceptos.Item("DIASF").Total >= 1, oConceptos.Item("DIASF").Total * 1.1666, 0)
                oConceptos.Item("DIASM").Total = IIf(oConceptos.Item("DIASM").Total >= 1, oConceptos.Item("DIASM").Total * 1.1666, 0)
                oConceptos.Item("DIAST").Total = IIf(oConceptos.Item("DIAST").Total >= 1, oConceptos.Item("DIAST").Total * 1.1666, 0)
                oConceptos.Item("DIASO").Total = IIf(oConceptos.Item("DIASO").Total >= 1, oConceptos.Item("DIASO").Total * 1.1666, 0)
                oConceptos.Item("DIASP").Total = IIf(oConceptos.Item("DIASP").Total >= 1, oConceptos.Item("DIASP").Total * 1.1666, 0)
                oConceptos.Item("DIASR").Total = IIf(oConceptos.Item("DIASR").Total >= 1, oConceptos.Item("DIASR").Total * 1.1666, 0)
                oConceptos.Item("DIASS").Total = IIf(oConceptos.Item("DIASS").Total >= 1, oConceptos.Item("DIASS").Total * 1.1666, 0)
                oConceptos.Item("DIASC").Total = IIf(oConceptos.Item("DIASC").Total >= 1, oConceptos.Item("DIASC").Total * 1.1666, 0)
                oConceptos.Item("DDESC").Total = IIf(oConceptos.Item("DDESC").Total >= 1, oConceptos.Item("DDESC").Total * 1.1666, 0)
                oConceptos.Item("DIASX").Total = IIf(oConceptos.Item("DIASX").Total >= 1, oConceptos.Item("DIASX").Total * 1.1666, 0)

                ' DAUS is rebuilt from the scaled values plus the unscaled DINCAP. DIASC, DDESC
                ' and DIASX are scaled but left out of the sum.
                oConceptos.Item("DAUS").Total = oConceptos.Item("DIASF").Total + oConceptos.Item("DINCAP").Total + oConceptos.Item("DIASM").Total + oConceptos.Item("DIAST").Total +
                                               oConceptos.Item("DIASO").Total + oConceptos.Item("DIASP").Total + oConceptos.Item("DIASR").Total + oConceptos.Item("DIASS").Total
            Else
                ' In every other case, including PagoVigencia "SI", DAUS is forced to 7.
                oConceptos.Item("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTrabajador.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function
    'DIAS AUSENTISMOS....
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Not binds after the comparison, so a nonzero Cap1 or a captured flag selects Cap1;
            ' otherwise the worker's absence days are used.
            If Not oCONCEPTOS("DAUS").Cap1 = 0 Or oCONCEPTOS("DAUS").Capturado = True Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DAUS").Cap1
            Else
                oCONCEPTOS("DAUS").Total = oTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts special-permission days (DPE) as the number of the worker's absence records of type
    ''' 'PE' dated within the period.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPeriodo
            Dim dtRegistros As DataTable
            Dim sSQL As String
            Dim iDias As Integer
            MessageBox.Show("FechaInicial : " & oPeriodo.FechaInicial & "   FechaFinal : " & oPeriodo.FechaFinal)
            ' When the worker returns no absence table, the count stays at 0.
            dtRegistros = oTRABAJADOR.GetAusentismos()
            If Not (dtRegistros Is Nothing) Then
                ' The dates are written as #MM/dd/yyyy# literals for the DataTable filter, and
                ' both period ends are inclusive.
                sSQL = "(fecha_ausentismo>=#" & Format(oPeriodo.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(oPeriodo.FechaFinal, "MM/dd/yyyy") & "#)" & " AND " &
                       "" & "(tipo_ausentismo IN ('PE'))"
                ' Each matching row counts as one day, so two records on the same date count
                ' twice.
                iDias = dtRegistros.Select(sSQL).Length
            End If
            MessageBox.Show("FechaInicial : " & oPeriodo.FechaInicial & "   FechaFinal : " & oPeriodo.FechaFinal & "  total: " & iDias)
            oCONCEPTOS("DPE").Total = iDias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest days always come from the worker, with no captured override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DINCAP (incapacity days) from a captured value or from the worker's incapacity days.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The same rule as DAUS applies: a nonzero Cap1 or a captured flag overrides the
            ' worker's value.
            If Not oCONCEPTOS("DINCAP").Cap1 = 0 Or oCONCEPTOS("DINCAP").Capturado = True Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
            Else
                oCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Estimates the employer's social-security provision by applying the most recent percentage
    ''' rates and the worker's risk rate to the integrated salary over the period's days, less
    ''' incapacity and, for some parts, absences.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oPeriodo As CLS_PERIODO = mPeriodo
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' dUMA is either the daily UMA or the minimum wage, depending on the AplicaUma flag of
            ' PIMSP. The thresholds are 3 and 25 times this base.
            Dim dUMA As Double = IIf(oCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario(), gPARAMS02.SalarioMinimoDf())
            Dim dUMA25 As Double = dUMA * 25
            Dim dUMA3 As Double = dUMA * 3
            Dim dTCFP As Double
            Dim dTCPP As Double
            Dim dTPDP As Double
            Dim dTCRPP As Double
            Dim dTIVP As Double
            Dim dTGUARD As Double
            Dim dTIVST As Double
            Dim dTRETIRO As Double
            Dim dAPINF As Double
            Dim dTCVP As Double
            Dim sSQL As String
            Dim drPorcImss As DataRow()
            Dim drPorcImssUlt As DataRow


            ' The rows are sorted by FECHA descending, so the first row is the latest rate set
            ' dated no later than now. With no row, every rate stays 0 and every part is 0.
            sSQL = "FECHA<='" & Now & "'"
            drPorcImss = dbPORCIMSS.Select(sSQL, "FECHA DESC")
            If drPorcImss.Length > 0 Then
                drPorcImssUlt = drPorcImss(0)
                dTCFP = drPorcImssUlt("cfp") ''%Cuota fija patron
                dTCPP = drPorcImssUlt("cpp") ''%Cuota prestaciones en dinero patron
                dTPDP = drPorcImssUlt("pdp") ''%Pensionados y discapacitados patron
                dTCRPP = drPorcImssUlt("crpp")
                dTIVP = drPorcImssUlt("ivp")
                dTGUARD = drPorcImssUlt("guard") ''%guarderias
                dTIVST = drPorcImssUlt("ivst")
                ' retiro, cvp and APINF may be null in the table and then count as 0. The other
                ' columns are read without that check.
                dTRETIRO = IIf(Not IsDBNull(drPorcImssUlt("retiro")), drPorcImssUlt("retiro"), 0)
                dTCVP = IIf(Not IsDBNull(drPorcImssUlt("cvp")), drPorcImssUlt("cvp"), 0)
                dAPINF = IIf(Not IsDBNull(drPorcImssUlt("APINF")), drPorcImssUlt("APINF"), 0)
            End If

            Dim DAUS As Integer = oCONCEPTOS.Item("DAUS").Total
            Dim dINCAP As Integer = oCONCEPTOS.Item("DINCAP").Total
            Dim dRT As Double
            Dim dSBC As Double
            Dim d1_Topada_IMSS As Double
            Dim d2_IMSS As Double
            Dim d2_INFONAVIT As Double
            Dim d3_IMSS_Ramo_VZ As Double
            Dim d4_Seguro_Prestaciones_Dinero As Double
            Dim d4_Guarderia_prestaciones_especie As Double
            Dim d5_GastosMedicosPens As Double

            ' Finds the worker's row in the employer-registration table, quoting any apostrophe in
            ' the worker key. With no row, the risk rate is 0.
            sSQL = "CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'"
            drPorcImss = gdtREgPATRONALES.Select(sSQL)
            If drPorcImss.Length > 0 Then
                drPorcImssUlt = drPorcImss(0)
                dRT = drPorcImssUlt("RIESGO_TRABAJO")
            Else
                dRT = 0
            End If
            ' The fixed part uses the base alone. For example, a base of 100 over 15 days at a cfp
            ' of 20.4 gives 100 * 15 * 0.204 = 306.
            dSBC = dUMA * (oPeriodo.Dias - dINCAP) * (dTCFP / 100) ''1
            ' Only salary above 3 times the base is charged. For example, an integrated salary of
            ' 500 with a base of 100 over 15 days at 1.1 gives (500 - 300) * 15 * 0.011 = 33.
            d1_Topada_IMSS = If(mTRABAJADOR.SueldoIntegrado > dUMA3, (mTRABAJADOR.SueldoIntegrado - dUMA3) * (oPeriodo.Dias - dINCAP) * (dTCPP / 100), 0)  ''2
            d2_IMSS = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - dINCAP) * (dTPDP / 100) '3
            d3_IMSS_Ramo_VZ = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - dINCAP) * (dTCRPP / 100) '3
            ' The risk-rate part also removes absence days, so 15 days with 1 incapacity and 2
            ' absence days leaves 12.
            d5_GastosMedicosPens = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (dINCAP + DAUS)) * (dRT / 100)

            ' From 25 times the base upward, dUMA times the ivst value replaces the integrated
            ' salary as the daily base. Below that, the salary itself is used.
            d4_Seguro_Prestaciones_Dinero = If(mTRABAJADOR.SueldoIntegrado >= dUMA25, dUMA * dTIVST * (oPeriodo.Dias - (dINCAP + DAUS)) * (dTIVP / 100), mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (dINCAP + DAUS)) * (dTIVP / 100))
            d2_INFONAVIT = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (dINCAP + DAUS)) * (dTGUARD / 100) ''4
            If mTRABAJADOR.SueldoIntegrado >= dUMA25 Then
                d4_Guarderia_prestaciones_especie = dUMA * dTIVST * (oPeriodo.Dias - (dINCAP + DAUS)) * (dTCVP / 100)
            Else
                d4_Guarderia_prestaciones_especie = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (dINCAP + DAUS)) * (dTCVP / 100)
            End If

            '' Validar
            d4_Seguro_Prestaciones_Dinero = IIf(d4_Seguro_Prestaciones_Dinero <= 0, 0, d4_Seguro_Prestaciones_Dinero)
            ' Any part that came out negative, for example when incapacity and absence days exceed
            ' the period's days, is set to 0 before summing.
            d4_Guarderia_prestaciones_especie = IIf(d4_Guarderia_prestaciones_especie <= 0, 0, d4_Guarderia_prestaciones_especie)
            dSBC = IIf(dSBC <= 0, 0, dSBC)
            d1_Topada_IMSS = IIf(d1_Topada_IMSS <= 0, 0, d1_Topada_IMSS)
            d2_IMSS = IIf(d2_IMSS <= 0, 0, d2_IMSS)
            d3_IMSS_Ramo_VZ = IIf(d3_IMSS_Ramo_VZ <= 0, 0, d3_IMSS_Ramo_VZ)
            d5_GastosMedicosPens = IIf(d5_GastosMedicosPens <= 0, 0, d5_GastosMedicosPens)
            d2_INFONAVIT = IIf(d2_INFONAVIT <= 0, 0, d2_INFONAVIT)

            oConceptos.Item("PROIV").Total = d4_Seguro_Prestaciones_Dinero
            oConceptos.Item("PROCV").Total = d4_Guarderia_prestaciones_especie
            ' PIMSP is the sum of all eight parts. PROIV and PROCV also keep two of those parts
            ' separately.
            oConceptos.Item("PIMSP").Total = dSBC + d1_Topada_IMSS + d2_IMSS + d3_IMSS_Ramo_VZ + d5_GastosMedicosPens +
                                             d4_Seguro_Prestaciones_Dinero + d2_INFONAVIT + d4_Guarderia_prestaciones_especie
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the housing-fund contribution at a flat 5% of integrated salary over the period's
    ''' days minus absences.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim dAUS As Integer = oConceptos.Item("DAUS").Total

            ' DAUS is first rounded into an Integer. For example, a salary of 400, 15 days and 1
            ' absence gives 400 * 14 * 0.05 = 280. Results at or below 0 become 0.
            oConceptos.Item("PINFP").Total = oTrabajador.SueldoIntegrado * (mPERIODO.Dias - dAUS) * 0.05
            oConceptos.Item("PINFP").Total = IIf(oConceptos.Item("PINFP").Total <= 0, 0, oConceptos.Item("PINFP").Total)
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions the year-end bonus as the configured bonus days divided by 365, times paid days
    ''' (DNOM plus DPEND), times the daily salary.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim drConfiguracion As DataRow()
            Dim antiguedad As Integer
            Dim sSQL As String

            ' Completed years of service plus 1: hired in December with a period ending the next
            ' January gives 0 + 1 = 1.
            antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dDiasAguinaldo As Double
            ' Looks up the integration factor by worker type and seniority year. With no matching
            ' row, the bonus stays 0 and PROAG is still written as 0.
            sSQL = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'"
            drConfiguracion = dbTIPOSINTEGRACION.Select(sSQL)
            If drConfiguracion.Length > 0 Then
                ' For example, 15 bonus days, 15 paid days and a daily salary of 300 give 15 / 365
                ' * 15 * 300 ≈ 184.93.
                dDiasAguinaldo = ((CInt(drConfiguracion(0)("dias_aguinaldo"))) / 365) * (oConceptos("DNOM").Total + oConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            oConceptos("PROAG").Total = dDiasAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
End Class
End Namespace
