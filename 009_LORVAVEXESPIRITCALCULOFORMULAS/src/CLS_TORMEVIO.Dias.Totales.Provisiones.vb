' Computes a worker's payroll day counts and employer provisions, writing each result into the
' Total, and sometimes the Cap1, of named entries in the concepts collection passed to every
' method. Most day counts let a captured value (Capturado or a non-zero Cap1) win over a computed
' one, and otherwise derive the figure from worker properties, period dates, gPARAMS02 settings or
' counts of filtered rows in global DataTables. The methods read one another's results from the
' collection, so each sees whatever its inputs held when it ran: DNOM reads DVAC, SEPD and the
' absence-day concepts, SEPD reads DNOM and DVIG, and the provisions read DNOM, DPEND, DAUS and
' DINCAP. Each method catches its own exceptions and shows them in a message box, so a failure
' leaves later totals unwritten and the run continues.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.MOD_TABLAS
Imports LORVAVEX.ZALBENO.MOD_GENERICO
Imports LORVAVEX.ZALBENO.MOD_GLOBALES
Imports LORVAVEX.ZALBENO.CALCULO.CLASES
Imports LORVAVEX.ZALBENO.DATOS

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DIASX to the number of gdtAUSENTISMOSc rows for this worker with tipo 'X' whose fha194
    ''' falls inside the period window. A captured value wins. When PagoVigencia is anything other
    ''' than "NO" and nothing was captured, the total is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim X As String
                Dim F As Date
                Dim Ff As Date

                Dim nTotal As Integer = 0
                If .Item("DIASX").Capturado Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                ElseIf gPARAMS02.PagoVigencia = "NO" Then
                    ' A TipoCorteAusentismo of "A" uses the period's cut-off dates. Any other
                    ' value uses its calendar dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        F = mPERIODO.FechaCorteInicial
                        Ff = mPERIODO.FechaCorteFinal
                    Else
                        F = mPERIODO.FechaInicial
                        Ff = mPERIODO.FechaFinal
                    End If
                    ' A last movement inside the window moves its start forward, so earlier days
                    ' are not counted. For example, with a window of 01/03 to 15/03 and a movement
                    ' on 10/03, only 10/03 to 15/03 is counted.
                    If mTRABAJADOR.FechaUltimoMov >= F And mTRABAJADOR.FechaUltimoMov <= Ff Then
                        F = mTRABAJADOR.FechaUltimoMov
                    End If
                    X = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(F, "dd/MM/yyyy") & "' and fha194<='" & Format(Ff, "dd/MM/yyyy") _
                    & "') and (tipo ='X')"
                    ' The row count becomes the day total, so each matching row counts as one day.
                    nTotal = gdtAUSENTISMOSc.Select(X).Length
                    .Item("DIASX").Total = nTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same window logic as DIASX, but against gdtVACACIONES rows with CLAVE_AUSENTISMO
    ''' 'V', and it is steered by TipoCorteVacaciones. It runs whatever PagoVigencia holds.
    ''' c_DIAS_DiasVacaciones also writes DVAC, so the later of the two calls decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim X As String
                Dim F As Date
                Dim Ff As Date

                Dim nTotal As Integer = 0
                If .Item("DVAC").Capturado Then
                    .Item("DVAC").Total = .Item("DVAC").Cap1
                Else
                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        F = mPERIODO.FechaCorteInicial
                        Ff = mPERIODO.FechaCorteFinal
                    Else
                        F = mPERIODO.FechaInicial
                        Ff = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= F And mTRABAJADOR.FechaUltimoMov <= Ff Then
                        F = mTRABAJADOR.FechaUltimoMov
                    End If
                    X = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(F, "dd/MM/yyyy") & "' and FECHA<='" & Format(Ff, "dd/MM/yyyy") _
                        & "') and (CLAVE_AUSENTISMO ='V')"
                    nTotal = gdtVACACIONES.Select(X).Length
                    .Item("DVAC").Total = nTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DNOM, the paid days. A captured DNOM is copied to both DNOM and DVIG. A captured
    ''' DVIG copies DVIG's Total, not its Cap1, so c_DVIG_DiasTrabajados must already have run.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim nDNOM As Double = 0
        Dim nDVIG As Double = 0
        Dim nDAusentimos As Double = 0
        Dim nDiasAInsertar As Double = 0
        Dim nDiasTrabajados As Double = 0
        Dim mTrab As CLS_TRABAJADORc
        Dim mCONCEPTS As CLS_COLLECTION_CONCEPTOS
        Try
            mTrab = mTRABAJADOR
            mCONCEPTS = mCONCEPTOS
            If mCONCEPTOS.Item("DNOM").Capturado Then
                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("DNOM").Cap1
                mCONCEPTOS.Item("DVIG").Total = mCONCEPTOS.Item("DNOM").Cap1
            Else
                If mCONCEPTOS.Item("DVIG").Capturado Then
                    mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("DVIG").Total
                Else
                    ' Here nDNOM and nDVIG are still 0, so the result is DiasTrabajados minus DVAC
                    ' plus SEPD. For example, 15 worked days, 2 vacation days and SEPD 2.5 give
                    ' 15.5.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        mCONCEPTOS.Item("DNOM").Total = mTrab.DiasTrabajados - mCONCEPTS.Item("DVAC").Total
                        nDAusentimos = mCONCEPTS.Item("DNOM").Total
                        mCONCEPTS.Item("DNOM").Total = nDAusentimos - (nDNOM + nDVIG) + mCONCEPTOS.Item("SEPD").Total
                    Else
                        ' SEPD is the Total written by c_SEPD_SeptimoDia, which is DVIG/6. For
                        ' example, 15 worked days, SEPD 2.5, DVAC 2, DIASC 0 and 3 absence days
                        ' give 15.5 - 2 = 13.5 here, and 10.5 after DAUS is subtracted below.
                        nDiasTrabajados = mTrab.DiasTrabajados + mCONCEPTS.Item("SEPD").Total
                        nDiasAInsertar = mCONCEPTS.Item("DVAC").Total + mCONCEPTS.Item("DIASC").Total
                        nDNOM = mCONCEPTS.Item("DIASF").Total + mCONCEPTS.Item("DINCAP").Total + mCONCEPTS.Item("DIASM").Total + mCONCEPTS.Item("DIAST").Total _
                            + mCONCEPTS.Item("DIASO").Total + mCONCEPTS.Item("DIASP").Total + mCONCEPTS.Item("DIASR").Total + mCONCEPTS.Item("DIASS").Total
                        mCONCEPTS.Item("DNOM").Total = nDiasTrabajados - nDiasAInsertar
                        ' The first clamp happens before absences are subtracted, so the final
                        ' clamp below is still needed.
                        If mCONCEPTS.Item("DNOM").Total < 0 Then mCONCEPTS.Item("DNOM").Total = 0
                        ' Each of the eight absence concepts has its Cap1 overwritten with its
                        ' computed Total, so after this call Cap1 no longer holds a captured
                        ' amount for them.
                        mCONCEPTS.Item("DIASF").Cap1 = mCONCEPTS.Item("DIASF").Total
                        mCONCEPTS.Item("DINCAP").Cap1 = mCONCEPTS.Item("DINCAP").Total
                        mCONCEPTS.Item("DIASM").Cap1 = mCONCEPTS.Item("DIASM").Total
                        mCONCEPTS.Item("DIAST").Cap1 = mCONCEPTS.Item("DIAST").Total
                        mCONCEPTS.Item("DIASO").Cap1 = mCONCEPTS.Item("DIASO").Total
                        mCONCEPTS.Item("DIASP").Cap1 = mCONCEPTS.Item("DIASP").Total
                        mCONCEPTS.Item("DIASR").Cap1 = mCONCEPTS.Item("DIASR").Total
                        mCONCEPTS.Item("DIASS").Cap1 = mCONCEPTS.Item("DIASS").Total
                        ' DAUS's Cap1 now becomes non-zero whenever any absence exists, so a later
                        ' c_DAUS_DiasAusentismos call keeps this sum instead of the worker's
                        ' DiasAusentismo.
                        mCONCEPTS.Item("DAUS").Cap1 = mCONCEPTS.Item("DINCAP").Cap1 + mCONCEPTS.Item("DIASM").Cap1 + mCONCEPTS.Item("DIAST").Cap1 + _
                            mCONCEPTS.Item("DIASF").Cap1 + mCONCEPTS.Item("DIASO").Cap1 + mCONCEPTS.Item("DIASP").Cap1 + mCONCEPTS.Item("DIASR").Cap1 + mCONCEPTS.Item("DIASS").Cap1

                        mCONCEPTS.Item("DAUS").Total = mCONCEPTS.Item("DINCAP").Total + mCONCEPTS.Item("DIASM").Total + mCONCEPTS.Item("DIAST").Total + _
                            mCONCEPTS.Item("DIASF").Total + mCONCEPTS.Item("DIASO").Total + mCONCEPTS.Item("DIASP").Total + mCONCEPTS.Item("DIASR").Total + mCONCEPTS.Item("DIASS").Total

                        mCONCEPTOS.Item("DAUS").Total = mCONCEPTS.Item("DIASF").Total + mCONCEPTS.Item("DINCAP").Total + mCONCEPTS.Item("DIASM").Total + mCONCEPTS.Item("DIAST").Total + _
                            mCONCEPTS.Item("DIASO").Total + mCONCEPTS.Item("DIASP").Total + mCONCEPTS.Item("DIASR").Total + mCONCEPTS.Item("DIASS").Total
                        ' DAUS is always recomputed from the eight absence totals in this branch,
                        ' so an earlier captured DAUS has no effect on DNOM.
                        mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("DNOM").Total - mCONCEPTOS.Item("DAUS").Total
                    End If
                End If
            End If
            ' This clamp covers every branch, including a captured negative Cap1. DVIG, copied
            ' earlier from Cap1, is not clamped here.
            If mCONCEPTS.Item("DNOM").Total < 0 Then mCONCEPTS.Item("DNOM").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds to concept 49 the Total of every type "P" concept listed in ConceptosPrevisionSocial.
    ''' The sum is added to whatever 49 already holds, so its Total must start from the intended
    ''' base before the call.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim nDiasTrabajados As Integer = mCONCEPT.Item("DNOM").Total + mCONCEPT.Item("DPEND").Total
            Dim nConceptValidador As Double = Convert.ToDouble(Decimal.Truncate(CDbl(IIf(mCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * nDiasTrabajados))
            For Each mCT As CLS_CONCEPTO In mCONCEPTOS
                Dim x As String = mCT.Clave.Trim & ","
                ' InStr returns a position, and a True comparison is -1 in VB, so the bitwise And
                ' keeps that position. The test is nonzero only when the key is in the list and
                ' the concept type is "P". Keys are matched between commas, so every entry
                ' in ConceptosPrevisionSocial, including the last, must end with a comma.
                If ((InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & x) And mCT.TipoConcepto.Trim = "P") <> 0) Then
                    mCONCEPT.Item("49").Total += mCT.Total
                End If
            Next
            ' EX49 mirrors the full amount of 49.
            mCONCEPT.Item("EX49").Total = mCONCEPT.Item("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from a non-zero captured Cap1, or else from the worker's DiasVacaciones when that
    ''' is positive. In both paths a zero leaves the earlier DVAC untouched, including one set by
    ''' c_DVAC_DiasDeVacaciones.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim nDiasVacaciones As Integer
            With mCONCEPTOS
                If .Item("DVAC").Capturado Then
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    nDiasVacaciones = mTRABAJADOR.DiasVacaciones
                    If nDiasVacaciones > 0 Then
                        .Item("DVAC").Total = nDiasVacaciones
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DVIG as DiasTrabajados minus vacation (DVAC), DIASC and DPXP days, so those concepts
    ''' must be computed first. A captured DVIG wins and skips the cap and the clamp.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTrab As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Dim mCONCEPS As CLS_COLLECTION_CONCEPTOS
        Dim nDiasPermisos As Double = 0
        Dim nDNOM As Double = 0
        Dim nDiasBaja As Double
        Dim nDiasIncapacidad As Double
        Dim nDiasMaternidad As Double
        Dim nDiasPermiso As Double
        Try
            mTrab = mTRABAJADOR
            mPer = mPERIODO
            mCONCEPS = mCONCEPTOS
            With mCONCEPS
                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    nDiasPermisos = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                    nDNOM = .Item("DIASF").Total
                    nDiasBaja = .Item("DIASO").Total
                    nDiasIncapacidad = .Item("DIASP").Total
                    nDiasMaternidad = .Item("DIASR").Total
                    nDiasPermiso = .Item("DIASS").Total
                    .Item("DVIG").Total = mTrab.DiasTrabajados - nDiasPermisos
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia "NO", a period category starting with "Q",
                        ' CategoriaFactor "C", PagoConfianza on and a month-end period, DVIG is
                        ' capped at 15. For example, 16 computed days become 15.
                        If Mid(mPer.Categoria, 1, 1) = "Q" And mTrab.CategoriaFactor.Trim = "C" And gPARAMS02.PagoConfianza Then
                            If mPer.IsMesFin Then
                                If .Item("DVIG").Total > 15 Then
                                    .Item("DVIG").Total = 15
                                End If
                            End If
                        End If
                    End If
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD's Cap1 to DNOM/6 and its Total to DVIG/6, whatever PagoVigencia holds. For
    ''' example, DNOM 12 and DVIG 15 give Cap1 2 and Total 2.5. It also rewrites DAUS.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim nSEPD As Double = 0
        Dim mTrab As CLS_TRABAJADORc
        Try
            mTrab = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    If gPARAMS02.PagoVigencia = "NO" Then
                        nSEPD = .Item("DNOM").Total / 6
                    Else
                        nSEPD = .Item("DVIG").Total / 6
                    End If
                    .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                    .Item("SEPD").Total = .Item("DVIG").Total / 6
                    ' A 7-day period zeroes both SEPD values.
                    If mPERIODO.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0
                    End If
                    ' With PagoVigencia "NO", DAUS is recomputed as the sum of the eight absence
                    ' concepts, the same sum c_DNOM_DiasDeNomina uses. Otherwise it is set to 7.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                            .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    Else
                        .Item("DAUS").Total = 7
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A non-zero Cap1 or a captured flag wins. Otherwise DAUS takes the worker's DiasAusentismo.
    ''' After c_DNOM_DiasDeNomina has filled Cap1, that sum is kept here.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the rows of the worker's own absence table with type 'PE' whose date is between the
    ''' period's calendar dates. There is no captured override, and the cut-off dates are never
    ''' used.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPT As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIOD As CLS_PERIODO = mPERIODO
            Dim nDAusentismos As System.Data.DataTable = mTrab.GetAusentismos()
            Dim nTotal As Integer
            If Not (nDAusentismos Is Nothing) Then
                ' The # delimiters make DataTable.Select compare real dates, written month first
                ' as its expression syntax reads them.
                Dim sfilter As String = "(fecha_ausentismo>=#" & Format(mPERIOD.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPERIOD.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                nTotal = nDAusentismos.Select(sfilter).Length
            End If
            ' When GetAusentismos returns Nothing, nTotal keeps its default of 0, so DPE is still
            ' written as 0.
            mCONCEPT.Item("DPE").Total = nTotal
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC on every call. Captured values are ignored.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as DAUS: a non-zero Cap1 or a captured flag wins, and otherwise the
    ''' worker's DiasIncapacidad is used.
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

    '=========================================PREVISIONES IMPRESOS=========================================
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Builds the employer social-security provision for the period from dated rates, the
        ' worker's risk rate and SueldoIntegrado. It writes the invalidity part to PROIV, the CV
        ' part to PROCV and the sum of all eight parts to PIMSP.
        Dim nSalarioTope As Double = 0
        Dim nFondoDeRetiro As Double = 0
        Dim nRetiro As Double = 0
        Dim nExcedente As Double = 0
        Dim nDiasMes As Integer
        Dim nPorPPAccidente As Double
        Dim nCuotaFija As Double
        Dim nPrestacEmpr As Double
        Dim nGastosMedNoGra As Double
        Dim nPrimaRT As Double
        Dim Invalidez As Double
        Dim Guarderias As Double
        Dim InvaliPatronal As Double

        Dim dtPeriodos As DataRow()
        Dim dRow As DataRow()
        Dim nAux As Double
        Dim aux As Double
        Dim mCONCEPS As CLS_COLLECTION_CONCEPTOS
        Dim dAPINF As Double
        Try
            mCONCEPS = mCONCEPTOS
            ' The base daily amount is UMA_Diario when the PIMSP concept has AplicaUma "SI", and
            ' SalarioMinimoDf otherwise. The thresholds at 25 and 3 times that base are derived
            ' from it.
            nSalarioTope = IIf(mCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            nFondoDeRetiro = nSalarioTope * 25  'fondo de retiro es 25 veces el salario minimo
            nRetiro = nSalarioTope * 3 'cuanto retiro aporta 3 veces el salario minimo
            nDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim nPorCIMSS As Double, nPorPPIMSS As Double, nPorDIMSS As Double, nPorTIMSS As Double, nPorPRetiro As Double
            Dim dAus As Integer, nCuantosDiasIncapacidad As Integer
            Dim nPorIV As Double, nPorGuard As Double, nPorIVST As Double, nPorEXD As Double
            Dim cerovacio As Integer = 0

            ' This takes the newest rate row dated no later than the period start. If no row
            ' matches, every rate stays 0 and only the risk premium can add to the total. Retiro,
            ' cvp and APINF may be null (read as 0), the other columns may not.
            dtPeriodos = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
            If dtPeriodos.Length > 0 Then
                dRow = dtPeriodos
                nPorCIMSS = dRow(0)("cfp")
                nPorPPIMSS = dRow(0)("cpp")
                nPorDIMSS = dRow(0)("pdp")
                nPorTIMSS = dRow(0)("crpp")
                nPorIV = dRow(0)("ivp")
                nPorGuard = dRow(0)("guard")
                nPorIVST = dRow(0)("ivst")
                nPorEXD = IIf(Not IsDBNull(dRow(0)("retiro")), dRow(0)("retiro"), 0)
                nPorPRetiro = IIf(Not IsDBNull(dRow(0)("cvp")), dRow(0)("cvp"), 0)
                dAPINF = IIf(Not IsDBNull(dRow(0)("APINF")), dRow(0)("APINF"), 0)
            End If
            ' dAus and the incapacity count are Integers, so fractional day totals are rounded to
            ' whole days. Because dAus is DAUS minus DINCAP, the later parts subtract DAUS in
            ' effect.
            dAus = mCONCEPS.Item("DAUS").Total - mCONCEPS.Item("DINCAP").Total
            nCuantosDiasIncapacidad = mCONCEPS.Item("DINCAP").Total

            ' A worker with no row in gdtREgPATRONALES gets a risk rate of 0, so the risk premium
            ' part is zero.
            dRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dRow.Length > 0 Then
                nPorPPAccidente = dRow(0)("RIESGO_TRABAJO")
            Else
                nPorPPAccidente = 0
            End If

            ' 1=  CUOTA FIJA PRIMER SUELDO MINIMO -----------
            nCuotaFija = nSalarioTope * (mPERIODO.Dias + cerovacio - nCuantosDiasIncapacidad) * (nPorCIMSS / 100) 'Total primer Salario Minimo
            ' Only the part of SueldoIntegrado above 3 times the base counts. For example, a base
            ' of 100 and SueldoIntegrado 500 give 200 × 14 days × cpp/100.
            If mTRABAJADOR.SueldoIntegrado > nRetiro Then
                nExcedente = (mTRABAJADOR.SueldoIntegrado - nRetiro) * (mPERIODO.Dias + cerovacio - nCuantosDiasIncapacidad) * (nPorPPIMSS / 100)
            Else
                nExcedente = 0
            End If
            nPrestacEmpr = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + cerovacio - nCuantosDiasIncapacidad) * (nPorDIMSS / 100)
            nGastosMedNoGra = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + cerovacio - nCuantosDiasIncapacidad) * (nPorTIMSS / 100)
            nPrimaRT = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + cerovacio - (nCuantosDiasIncapacidad + dAus)) * (nPorPPAccidente / 100) ' (S.I.*DPC*%RT)
            ' invalidez y vida patronales
            If mTRABAJADOR.SueldoIntegrado >= nFondoDeRetiro Then
                Invalidez = nSalarioTope * nPorIVST * (mPERIODO.Dias - (nCuantosDiasIncapacidad + dAus)) * (nPorIV / 100)  'si sdo.Int. >= Fondo de Retiro se saca de esta forma & no de la otra detallada abajo
            Else
                Invalidez = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + cerovacio - (nCuantosDiasIncapacidad + dAus)) * (nPorIV / 100) 'Multiplic.Sdo.Int (P.I.V.P.)
            End If
            Guarderias = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + cerovacio - (nCuantosDiasIncapacidad + dAus)) * (nPorGuard / 100)
            If mTRABAJADOR.SueldoIntegrado >= nFondoDeRetiro Then
                InvaliPatronal = nSalarioTope * nPorIVST * (mPERIODO.Dias + cerovacio - (nCuantosDiasIncapacidad + dAus)) * (nPorPRetiro / 100) 'si sdo.Int. >= Fondo de Retiro se saca de esta forma & no de la otra detallada abajo
                nAux = mCONCEPS.Item("DNOM").Total + mCONCEPS.Item("DPEND").Total
                aux = dAPINF / 100

            Else
                InvaliPatronal = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + cerovacio - (nCuantosDiasIncapacidad + dAus)) * (nPorPRetiro / 100)
                nAux = mTRABAJADOR.SueldoIntegrado
                nAux = mCONCEPS.Item("DNOM").Total + mCONCEPS.Item("DPEND").Total
                aux = dAPINF / 100
            End If

            ' PROIV and PROCV are overwritten on every call, even when no rate row matched and
            ' both are 0.
            mCONCEPS.Item("PROIV").Total = Invalidez
            mCONCEPS.Item("PROCV").Total = InvaliPatronal
            mCONCEPS.Item("PIMSP").Total = nCuotaFija + nExcedente + nPrestacEmpr + nGastosMedNoGra + nPrimaRT + Invalidez + Guarderias + InvaliPatronal
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing-fund provision as 5% of SueldoIntegrado times the period days minus
    ''' DAUS. For example, 400 × (15 + 1 − 2) × 0.05 = 280.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCONCEPS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim nDiasCuota As Integer
                Dim nDiasDelMes As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
                Dim nAddAbierto As Integer = 0
                ' One extra day is added only for a 31-day month, a period category starting with
                ' "Q", a month-end period, a TipoTrabajador starting with "C" and PagoConfianza
                ' on.
                If nDiasDelMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    nAddAbierto = 1
                End If
                ' nDiasCuota is an Integer, so a fractional DAUS is rounded to whole days.
                nDiasCuota = mCONCEPS.Item("DAUS").Total
                mCONCEPS.Item("PINFP").Total = (.SueldoIntegrado * (mPER.Dias + nAddAbierto - nDiasCuota)) * 0.05  'Multiplicac Sdo.Integ. * 5%
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the year-end bonus days for the worker's type and seniority over paid days. For
    ''' example, 15 bonus days, DNOM + DPEND of 15 and SueldoDiario 300 give 15/365 × 15 × 300 ≈
    ''' 184.93.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim nDiasAguinaldo As Double = 0
        Dim nAntiguedad As Integer
        'Aguinaldo o ProvisionAguinaldo
        Try
            Dim mCONCEPS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Seniority counts anniversaries, not calendar-year changes. Someone hired in
            ' December whose period ends the next January gets antiguedad 1.
            nAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Both the factor key and the seniority are matched as quoted text. With no matching
            ' row, PROAG is written as 0.
            Dim muestrAguinaldos() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntiguedad & "'")
            If muestrAguinaldos.Length > 0 Then
                nDiasAguinaldo = CInt(muestrAguinaldos(0)("dias_aguinaldo"))
                nDiasAguinaldo = nDiasAguinaldo / 365 * (mCONCEPS.Item("DNOM").Total + mCONCEPS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCONCEPS.Item("PROAG").Total = nDiasAguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
