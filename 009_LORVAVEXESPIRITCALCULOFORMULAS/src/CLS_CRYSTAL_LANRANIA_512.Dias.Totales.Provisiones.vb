' Computes day counts and employer provisions for one worker in one period, writing each result
' into the Total (and sometimes Cap1) of keyed entries in the shared concepts collection instead
' of returning a value. Most day counts take Cap1 as-is when the entry is marked captured, and
' otherwise derive a figure from worker fields, period dates, global parameters or global tables.
' Later figures read earlier ones: DNOM and DVIG subtract DVAC and absence totals, SEPD divides
' DNOM and DVIG, and the provisions read DAUS, DINCAP, DNOM and DPEND, so results depend on which
' entries were filled first. Errors are caught and shown in a message box.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    '-------------------------------------------------------------
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(
     ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO,
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured Cap1 wins; otherwise DIASX is only computed when PagoVigencia is "NO", so
        ' with any other setting DIASX.Total keeps whatever it held before the call.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim lValue As Integer = 0
            If moCONCEPTOS("DIASX").Capturado = True Then
                moCONCEPTOS("DIASX").Total = moCONCEPTOS("DIASX").Cap1
            Else
                'SI NO SE PAGA VIGENCIA
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim lsCondicion As String
                    Dim ldFechaInicial, ldFechaFinal As Date
                    ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                    ' uses the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        ldFechaInicial = mPERIODO1.FechaCorteInicial
                        ldFechaFinal = mPERIODO1.FechaCorteFinal
                    Else
                        ldFechaInicial = mPERIODO1.FechaInicial
                        ldFechaFinal = mPERIODO1.FechaFinal
                    End If
                    ' A last movement date inside the window moves the start forward to it, so
                    ' only days from that date on are counted; e.g. a window of days 1 to 15 with
                    ' the last movement on day 10 counts days 10 to 15.
                    If (TRABAJADOR.FechaUltimoMov >= ldFechaInicial And TRABAJADOR.FechaUltimoMov <= ldFechaFinal) Then
                        ldFechaInicial = TRABAJADOR.FechaUltimoMov
                    End If
                    ' The dates are written as quoted dd/MM/yyyy text, and the result is the
                    ' number of matching type X rows for the worker's trimmed key, not a sum of
                    ' any column.
                    lsCondicion = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(ldFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    lValue = gdtAUSENTISMOSc.Select(lsCondicion).Length
                    moCONCEPTOS("DIASX").Total = lValue
                End If
            End If
        Catch ex As Exception
            ' A failure is shown to the user and not rethrown, so the caller carries on with DIASX
            ' as it was.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------
    Public Overridable Function c_DVAC_DiasDeVacaciones(
                                              ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim lValue As Integer = 0

            ' Same shape as DIASX, but when not captured the count is always computed, using
            ' TipoCorteVacaciones and the vacations table.
            If moCONCEPTOS("DVAC").Capturado = True Then
                moCONCEPTOS("DVAC").Total = moCONCEPTOS("DVAC").Cap1
            Else

                Dim lsCondicion As String
                Dim ldFechaInicial, ldFechaFinal As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    ldFechaInicial = mPERIODO1.FechaCorteInicial
                    ldFechaFinal = mPERIODO1.FechaCorteFinal
                Else
                    ldFechaInicial = mPERIODO1.FechaInicial
                    ldFechaFinal = mPERIODO1.FechaFinal
                End If

                If (TRABAJADOR.FechaUltimoMov >= ldFechaInicial And TRABAJADOR.FechaUltimoMov <= ldFechaFinal) Then
                    ldFechaInicial = TRABAJADOR.FechaUltimoMov
                End If

                ' Counts rows of gdtVACACIONES for the worker with CLAVE_AUSENTISMO 'V' inside the
                ' window; the count replaces DVAC.Total outright.
                lsCondicion = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(ldFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(ldFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                lValue = gdtVACACIONES.Select(lsCondicion).Length

                moCONCEPTOS("DVAC").Total = lValue

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DNOM from a capture, a DVIG capture or worker days less vacation and absence
    ''' entries; it reads DVAC, DIASC, SEPD and the absence entries as they stand at call time.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(
                                      ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared before the Try so the Catch can put the worker's key in its message.
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lTotal As Double = 0
        Dim lDias As Double = 0
        Dim lBaja As Double = 0

        Try

            TRABAJADOR = mTRABAJADOR
            moCONCEPTOS = mCONCEPTOS

            ' A captured DNOM also overwrites DVIG.Total with the same Cap1; a captured DVIG
            ' instead copies DVIG.Total, not its Cap1, so DVIG must already have been totalled for
            ' this to carry the captured value.
            If moCONCEPTOS("DNOM").Capturado = True Then
                moCONCEPTOS("DNOM").Total = moCONCEPTOS("DNOM").Cap1
                moCONCEPTOS("DVIG").Total = moCONCEPTOS("DNOM").Cap1
            ElseIf moCONCEPTOS("DVIG").Capturado = True Then
                moCONCEPTOS("DNOM").Total = moCONCEPTOS("DVIG").Total
            Else
                ' With PagoVigencia "SI", lTotal and lBaja are still zero here, so DNOM =
                ' DiasTrabajados − DVAC + SEPD; e.g. 15 − 2 + 2.5 = 15.5.
                If gPARAMS02.PagoVigencia = "SI" Then
                    moCONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - moCONCEPTOS("DVAC").Total
                    lDias = moCONCEPTOS("DNOM").Total
                    moCONCEPTOS("DNOM").Total = lDias - (lTotal + lBaja) + moCONCEPTOS("SEPD").Total
                Else
                    ' Otherwise the worked days plus SEPD are reduced by DVAC and DIASC, clamped
                    ' at zero, and then reduced by the absence sum.
                    lDias = TRABAJADOR.DiasTrabajados + moCONCEPTOS("SEPD").Total
                    lTotal = moCONCEPTOS("DVAC").Total + moCONCEPTOS("DIASC").Total
                    lBaja = moCONCEPTOS("DIASF").Total _
                          + moCONCEPTOS("DINCAP").Total _
                          + moCONCEPTOS("DIASM").Total _
                          + moCONCEPTOS("DIAST").Total _
                          + moCONCEPTOS("DIASO").Total _
                          + moCONCEPTOS("DIASP").Total _
                          + moCONCEPTOS("DIASR").Total _
                          + moCONCEPTOS("DIASS").Total
                    ' Example: 15 worked days, SEPD 2.5, DVAC 2 and DIASC 1 give 14.5 before
                    ' absences are taken off.
                    moCONCEPTOS("DNOM").Total = lDias - lTotal
                    If moCONCEPTOS("DNOM").Total < 0 Then moCONCEPTOS("DNOM").Total = 0
                    ' Each absence Total is copied into its Cap1, so a later call of
                    ' c_DINCAP_DiasIncapacidad or c_DAUS_DiasAusentismos, which keep any non-zero
                    ' Cap1, keeps these values instead of re-reading the worker.
                    moCONCEPTOS("DIASF").Cap1 = moCONCEPTOS("DIASF").Total
                    moCONCEPTOS("DINCAP").Cap1 = moCONCEPTOS("DINCAP").Total
                    moCONCEPTOS("DIASM").Cap1 = moCONCEPTOS("DIASM").Total
                    moCONCEPTOS("DIAST").Cap1 = moCONCEPTOS("DIAST").Total
                    moCONCEPTOS("DIASO").Cap1 = moCONCEPTOS("DIASO").Total
                    moCONCEPTOS("DIASP").Cap1 = moCONCEPTOS("DIASP").Total
                    moCONCEPTOS("DIASR").Cap1 = moCONCEPTOS("DIASR").Total
                    moCONCEPTOS("DIASS").Cap1 = moCONCEPTOS("DIASS").Total

                    ' DAUS Cap1 and Total both become the sum of the same eight absence entries.
                    moCONCEPTOS("DAUS").Cap1 = moCONCEPTOS("DINCAP").Cap1 _
                                             + moCONCEPTOS("DIASM").Cap1 _
                                             + moCONCEPTOS("DIAST").Cap1 _
                                             + moCONCEPTOS("DIASF").Cap1 _
                                             + moCONCEPTOS("DIASO").Cap1 _
                                             + moCONCEPTOS("DIASP").Cap1 _
                                             + moCONCEPTOS("DIASR").Cap1 _
                                             + moCONCEPTOS("DIASS").Cap1

                    moCONCEPTOS("DAUS").Total = moCONCEPTOS("DINCAP").Total _
                                              + moCONCEPTOS("DIASM").Total _
                                              + moCONCEPTOS("DIAST").Total _
                                              + moCONCEPTOS("DIASF").Total _
                                              + moCONCEPTOS("DIASO").Total _
                                              + moCONCEPTOS("DIASP").Total _
                                              + moCONCEPTOS("DIASR").Total _
                                              + moCONCEPTOS("DIASS").Total

                    moCONCEPTOS("DAUS").Total = moCONCEPTOS("DIASF").Total _
                                              + moCONCEPTOS("DINCAP").Total _
                                              + moCONCEPTOS("DIASM").Total _
                                              + moCONCEPTOS("DIAST").Total _
                                              + moCONCEPTOS("DIASO").Total _
                                              + moCONCEPTOS("DIASP").Total _
                                              + moCONCEPTOS("DIASR").Total _
                                              + moCONCEPTOS("DIASS").Total
                    ' Absences come off after the first clamp: 14.5 − 4 absence days leaves 10.5,
                    ' and the check after the If clamps again if the absences exceed the days.
                    moCONCEPTOS("DNOM").Total = moCONCEPTOS("DNOM").Total - moCONCEPTOS("DAUS").Total
                End If
            End If
            ' Runs for every branch, so a negative captured Cap1 or copied DVIG also ends as 0.
            If moCONCEPTOS("DNOM").Total < 0 Then
                moCONCEPTOS("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    '-----------------------------------------------------
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Assigning the Double sum to an Integer rounds it, with halves going to the even
            ' number, so 10.5 days become 10.
            Dim lNumDias As Integer = moCONCEPTOS("DNOM").Total + moCONCEPTOS("DPEND").Total
            ' The daily rate is UMA_Diario or SalarioMinimoDf, chosen by the 49 entry's AplicaUma
            ' flag, times the day count; truncation then drops the fraction, e.g. 100.5 × 15 =
            ' 1507.5 gives a cap of 1507.
            Dim lSM As Decimal = CDec(CDbl(IIf(moCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * lNumDias)

            Dim lTotal As Double = Convert.ToDouble(Decimal.Truncate(lSM))

            Dim loCon As CLS_CONCEPTO
            Dim lsClave As String
            ' Adds onto whatever 49.Total already holds the Total of each perception (TipoConcepto
            ' "P") whose key is in ConceptosPrevisionSocial, after spaces are removed from that
            ' list.
            For Each loCon In mCONCEPTOS
                lsClave = loCon.Clave.Trim & ","
                ' InStr returns a position, and And with the Boolean works bitwise. Any
                ' nonzero position combined with True (-1) stays nonzero. Each key in the list
                ' must be followed by a comma, including the last one. A comma is put in
                ' front of both the list and the key, so "1," is not found inside "11,".
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & lsClave) And loCon.TipoConcepto.Trim = "P" Then
                    moCONCEPTOS("49").Total += loCon.Total
                End If
            Next loCon
            ' EX49 mirrors the 49 amount, up to the cap in lTotal.
            moCONCEPTOS("EX49").Total = moCONCEPTOS("49").Total
            ' Example: 49 at 2000 with a cap of 1507 leaves EX49 at 1507, while 49 itself keeps
            ' 2000.
            If moCONCEPTOS("EX49").Total > lTotal Then moCONCEPTOS("EX49").Total = lTotal
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A second writer of DVAC.Total: a captured non-zero Cap1, or else a positive DiasVacaciones
    ''' from the worker, replaces it, while a captured zero or a non-positive worker value leaves it
    ''' untouched, so whichever of this and c_DVAC_DiasDeVacaciones runs later decides DVAC.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim lValue As Integer
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If moCONCEPTOS("DVAC").Capturado = True Then
                If moCONCEPTOS("DVAC").Cap1 <> 0 Then
                    moCONCEPTOS("DVAC").Total = moCONCEPTOS("DVAC").Cap1
                End If
            Else
                ' lValue is an Integer, so a fractional DiasVacaciones is rounded on assignment.
                lValue = TRABAJADOR.DiasVacaciones
                If lValue > 0 Then
                    moCONCEPTOS("DVAC").Total = lValue
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DVIG is worked days minus DVAC, DIASC and DPXP, floored at zero, unless captured; the no-pay
    ''' absence sum only takes part in the fortnight check.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim PERIODO As CLS_PERIODO = Nothing
        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim lDiasPagables As Double = 0
        Dim lDiasNoPagables As Double = 0

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            moCONCEPTOS = mCONCEPTOS

            If moCONCEPTOS("DVIG").Capturado = True Then
                moCONCEPTOS("DVIG").Total = moCONCEPTOS("DVIG").Cap1
            Else

                lDiasPagables = moCONCEPTOS("DVAC").Total _
                              + moCONCEPTOS("DIASC").Total _
                              + moCONCEPTOS("DPXP").Total

                ' lDiasNoPagables is not subtracted from DVIG; it only feeds the check below.
                lDiasNoPagables = moCONCEPTOS("DIASF").Total _
                                + moCONCEPTOS("DIASO").Total _
                                + moCONCEPTOS("DIASP").Total _
                                + moCONCEPTOS("DIASR").Total _
                                + moCONCEPTOS("DIASS").Total
                moCONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - lDiasPagables

                ' PERIODO QUINCENA (10 AGO 2021)
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For a period whose Categoria starts with "Q", when the no-pay absences
                    ' exceed the worked days, DVIG is reset to the full DiasTrabajados, dropping
                    ' the subtraction above; e.g. 15 worked days with 16 such days gives 15.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And (lDiasNoPagables > TRABAJADOR.DiasTrabajados And True) Then
                        moCONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados
                    End If
                End If

                If moCONCEPTOS("DVIG").Total < 0 Then moCONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the Catch can name the worker.
        Dim TRABAJADOR As CLS_TRABAJADORc = Nothing

        Try

            TRABAJADOR = mTRABAJADOR
            Dim moPERIODO As CLS_PERIODO = mPERIODO
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTotalSemana As Double

            If gPARAMS02.PagoVigencia = "NO" Then
                lTotalSemana = moCONCEPTOS("DNOM").Total / 6 'Normal
            Else
                lTotalSemana = moCONCEPTOS("DVIG").Total / 6 'Cuando se usa por vigencia
            End If
            ' Cap1 keeps DNOM/6 and Total keeps DVIG/6; e.g. 12 DNOM days give Cap1 2 and 15 DVIG
            ' days give Total 2.5. This reads DNOM while c_DNOM_DiasDeNomina adds SEPD.Total, so
            ' each sees whatever the other left at call time.
            moCONCEPTOS("SEPD").Cap1 = moCONCEPTOS("DNOM").Total / 6 'Se guarda lo calculado por Nomina
            moCONCEPTOS("SEPD").Total = moCONCEPTOS("DVIG").Total / 6

            ' PETICION 11 DE JULIO 2017
            If moPERIODO.Dias = 7 Then
                ' A period of exactly seven days gets no SEPD at all, in both Cap1 and Total.
                moCONCEPTOS("SEPD").Cap1 = 0
                moCONCEPTOS("SEPD").Total = 0
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                ' Besides SEPD, this overwrites DAUS.Total: with PagoVigencia "NO" it becomes the
                ' same eight-absence sum used in c_DNOM_DiasDeNomina, otherwise the fixed 7.
                moCONCEPTOS("DAUS").Total = moCONCEPTOS("DIASF").Total _
                                           + moCONCEPTOS("DINCAP").Total _
                                           + moCONCEPTOS("DIASM").Total _
                                           + moCONCEPTOS("DIAST").Total _
                                           + moCONCEPTOS("DIASO").Total _
                                           + moCONCEPTOS("DIASP").Total _
                                           + moCONCEPTOS("DIASR").Total _
                                           + moCONCEPTOS("DIASS").Total
            Else

                moCONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    '-----------------------------------------------------
    Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A non-zero Cap1 counts as a capture even when Capturado is False, so a Cap1 left by
            ' c_DNOM_DiasDeNomina is kept; only a zero, uncaptured Cap1 falls back to the worker's
            ' DiasAusentismo.
            If moCONCEPTOS("DAUS").Cap1 <> 0 Or moCONCEPTOS("DAUS").Capturado = True Then
                moCONCEPTOS("DAUS").Total = moCONCEPTOS("DAUS").Cap1
            Else
                moCONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim loATr As System.Data.DataTable
            Dim lsFilter As String
            Dim lValue As Integer
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim loPer As CLS_PERIODO = mPERIODO
            Dim loTRAB As CLS_TRABAJADORc = mTRABAJADOR

            ' Unlike DIASX and DVAC, the window is the period's own dates with no cut-off or
            ' last-movement adjustment, written as #MM/dd/yyyy# literals, and only type 'PE' rows
            ' count.
            loATr = loTRAB.GetAusentismos()
            If Not (loATr Is Nothing) Then
                lsFilter = "(fecha_ausentismo>=#" & Format(loPer.FechaInicial, "MM/dd/yyyy") & "#)" & _
                           " AND " & _
                           "(fecha_ausentismo<=#" & Format(loPer.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                lValue = loATr.Select(lsFilter).Length
            End If
            ' When the worker has no absences table, lValue stays 0 and DPE.Total is set to 0.
            moCONCEPTOS("DPE").Total = lValue
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function
    '-----------------------------------------------------
    Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim moTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' No capture check is made here; DDESC always takes the worker's DiasDescanso.
            moCONCEPTOS("DDESC").Total = moTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------
    Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same rule as DAUS: a non-zero Cap1 or the captured flag keeps Cap1, otherwise the
            ' worker's DiasIncapacidad is used.
            If moCONCEPTOS("DINCAP").Cap1 <> 0 Or moCONCEPTOS("DINCAP").Capturado = True Then
                moCONCEPTOS("DINCAP").Total = moCONCEPTOS("DINCAP").Cap1
            Else
                moCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function
    '-----------------------------------------------------
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared before the Try; the rate variables stay 0 when no rate row is found, which
        ' makes every rate-based amount 0.
        Dim moPERIODO As CLS_PERIODO
        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim loRows() As System.Data.DataRow
        Dim loRow As System.Data.DataRow
        Dim lSM, lTope25, lTope3, lCuotaFija, lExcedente, lPrestDinero, lGastosMedicos, lRiesgo, lInvVida, lGuarderia, lTopeIV As Double
        Dim lImpCuotaFija, lImpExcedente, lImpPrestDinero, lImpGastosMedicos, lImpRiesgo, lImpInvVida, lImpGuarderia As Double
        Dim lPorcCesVejez, lPorcInfonavit As Double
        Try
            moPERIODO = mPERIODO
            moCONCEPTOS = mCONCEPTOS
            ' lSM is UMA_Diario or SalarioMinimoDf by the PIMSP entry's AplicaUma flag; the two
            ' thresholds are 25 and 3 times it.
            lSM = CDbl(IIf(moCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            lTope25 = lSM * 25
            lTope3 = lSM * 3
            Dim lDiasMes As Integer = Date.DaysInMonth(Year(moPERIODO.FechaInicial), Month(moPERIODO.FechaInicial))
            Dim lImpCesVejez, lImpInfonavit As Double
            Dim lDiasAusentismo, lDiasIncapacidad As Integer
            Dim lDiaAdicional As Integer = 0

            ' Rates come from the dbPORCIMSS row with the greatest FECHA not after now, by sorting
            ' FECHA descending and taking the first row; the rate columns are percentages, divided
            ' by 100 below.
            loRows = dbPORCIMSS.Select("FECHA<='" & CStr(Now) & "'", "FECHA DESC")
            If loRows.Length > 0 Then
                loRow = loRows(0)
                lCuotaFija = CDbl(loRow("cfp"))
                lExcedente = CDbl(loRow("cpp"))
                lPrestDinero = CDbl(loRow("pdp"))
                lGastosMedicos = CDbl(loRow("crpp"))
                lInvVida = CDbl(loRow("ivp"))
                lGuarderia = CDbl(loRow("guard"))
                lTopeIV = CDbl(loRow("ivst"))
                ' retiro, cvp and APINF count as 0 when DBNull; the other columns go straight
                ' through CDbl, which throws on DBNull and ends in the Catch.
                Dim lRetiro As Double = CDbl(IIf(Not IsDBNull(loRow("retiro")), loRow("retiro"), 0))
                lPorcCesVejez = CDbl(IIf(Not IsDBNull(loRow("cvp")), loRow("cvp"), 0))
                lPorcInfonavit = CDbl(IIf(Not IsDBNull(loRow("APINF")), loRow("APINF"), 0))
            End If

            ' DAUS, as summed in this class, includes DINCAP, so the two are split; e.g. DAUS 5
            ' and DINCAP 2 give 3 absence days and 2 incapacity days.
            lDiasAusentismo = CInt(moCONCEPTOS("DAUS").Total - moCONCEPTOS("DINCAP").Total)
            lDiasIncapacidad = CInt(moCONCEPTOS("DINCAP").Total)

            ' The risk rate comes from the worker's first employer-register row; with no row it is
            ' 0 and that amount drops out.
            loRows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If loRows.Length > 0 Then
                loRow = loRows(0)
                lRiesgo = CDbl(loRow("RIESGO_TRABAJO"))
            Else
                lRiesgo = 0
            End If

            ' The fixed quota, surplus, cash and medical parts subtract incapacity days only,
            ' while risk, InvVida, Guarderia and CesVejez also subtract absence days; e.g. a
            ' 15-day period with 2 incapacity and 3 absence days uses 13 and 10 days.
            lImpCuotaFija = lSM * (moPERIODO.Dias + lDiaAdicional - lDiasIncapacidad) * (lCuotaFija / 100)
            ' The surplus is charged only on the part of SueldoIntegrado above three times lSM;
            ' e.g. lSM 100, salary 450, 13 days and a 1.1 rate give 150 × 13 × 0.011 = 21.45.
            If mTRABAJADOR.SueldoIntegrado > lTope3 Then
                lImpExcedente = (mTRABAJADOR.SueldoIntegrado - lTope3) * (moPERIODO.Dias + lDiaAdicional - lDiasIncapacidad) * (lExcedente / 100)
            Else
                lImpExcedente = 0
            End If
            lImpPrestDinero = mTRABAJADOR.SueldoIntegrado * (moPERIODO.Dias + lDiaAdicional - lDiasIncapacidad) * (lPrestDinero / 100)
            lImpGastosMedicos = mTRABAJADOR.SueldoIntegrado * (moPERIODO.Dias + lDiaAdicional - lDiasIncapacidad) * (lGastosMedicos / 100)
            lImpRiesgo = mTRABAJADOR.SueldoIntegrado * (moPERIODO.Dias + lDiaAdicional - (lDiasIncapacidad + lDiasAusentismo)) * (lRiesgo / 100)
            ' At or above 25 times lSM the salary base becomes lSM × lTopeIV instead of
            ' SueldoIntegrado; the same swap is made for CesVejez and Infonavit below.
            If mTRABAJADOR.SueldoIntegrado >= lTope25 Then
                lImpInvVida = lSM * lTopeIV * (moPERIODO.Dias - (lDiasIncapacidad + lDiasAusentismo)) * (lInvVida / 100)
            Else
                lImpInvVida = mTRABAJADOR.SueldoIntegrado * (moPERIODO.Dias + lDiaAdicional - (lDiasIncapacidad + lDiasAusentismo)) * (lInvVida / 100)
            End If
            lImpGuarderia = mTRABAJADOR.SueldoIntegrado * (moPERIODO.Dias + lDiaAdicional - (lDiasIncapacidad + lDiasAusentismo)) * (lGuarderia / 100)
            If mTRABAJADOR.SueldoIntegrado >= lTope25 Then
                lImpCesVejez = lSM * lTopeIV * (moPERIODO.Dias + lDiaAdicional - (lDiasIncapacidad + lDiasAusentismo)) * (lPorcCesVejez / 100)
                ' This amount is based on DNOM + DPEND days rather than on the period's days.
                lImpInfonavit = lSM * lTopeIV * (moCONCEPTOS("DNOM").Total + moCONCEPTOS("DPEND").Total) * (lPorcInfonavit / 100)
            Else
                lImpCesVejez = mTRABAJADOR.SueldoIntegrado * (moPERIODO.Dias + lDiaAdicional - (lDiasIncapacidad + lDiasAusentismo)) * (lPorcCesVejez / 100)
                lImpInfonavit = mTRABAJADOR.SueldoIntegrado * (moCONCEPTOS("DNOM").Total + moCONCEPTOS("DPEND").Total) * (lPorcInfonavit / 100)
            End If

            ' PROIV and PROCV keep two of the parts on their own, and PIMSP gets the sum of all
            ' eight parts.
            moCONCEPTOS("PROIV").Total = lImpInvVida
            moCONCEPTOS("PROCV").Total = lImpCesVejez
            moCONCEPTOS("PIMSP").Total = lImpCuotaFija + lImpExcedente + lImpPrestDinero + lImpGastosMedicos + lImpRiesgo + lImpInvVida + lImpGuarderia + lImpCesVejez
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim moPERIODO As CLS_PERIODO = mPERIODO
            Dim lDiasMes As Integer = Date.DaysInMonth(Year(moPERIODO.FechaInicial), Month(moPERIODO.FechaInicial))
            Dim lDiasAusentismo As Integer
            Dim lDiaAdicional As Integer = 0

            ' One extra day is added only when the month of FechaInicial has 31 days, Categoria
            ' starts with "Q", IsMesFin is true, TipoTrabajador starts with "C" and PagoConfianza
            ' is set.
            If lDiasMes = 31 And Mid(moPERIODO.Categoria, 1, 1) = "Q" And moPERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                lDiaAdicional = 1
            End If
            lDiasAusentismo = CInt(moCONCEPTOS("DAUS").Total)
            ' DAUS here still includes incapacity days; e.g. SueldoIntegrado 500, 15 days + 1
            ' extra − 2 DAUS gives 500 × 14 × 0.05 = 350.
            moCONCEPTOS("PINFP").Total = TRABAJADOR.SueldoIntegrado * (moPERIODO.Dias + lDiaAdicional - lDiasAusentismo) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim moCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim loRows() As System.Data.DataRow
        Dim lTotal As Double = 0
        Try
            moCONCEPTOS = mCONCEPTOS
            ' Completed years of service plus one: hired in December with a period ending the
            ' following January gives 1.
            Dim lAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Aguinaldo days come from the dbTIPOSINTEGRACION row matching the worker type and
            ' that seniority year; with no row, PROAG is set to 0.
            loRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(lAntiguedad) & "'")
            If loRows.Length > 0 Then
                ' Example: 15 aguinaldo days, DNOM + DPEND of 15 and SueldoDiario 400 give 15 /
                ' 365 × 15 × 400 ≈ 246.58.
                lTotal = CInt(loRows(0)("dias_aguinaldo")) / 365 * (moCONCEPTOS("DNOM").Total + moCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            moCONCEPTOS("PROAG").Total = lTotal
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

End Class
