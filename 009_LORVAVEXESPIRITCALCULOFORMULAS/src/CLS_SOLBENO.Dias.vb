' Computes day counts for one worker and one payroll period for a set of absence-related payroll
' concepts, and writes each count into the concept collection instead of returning it. Most
' methods follow the same pattern. A concept marked Capturado keeps its captured Cap1 as its
' Total. Otherwise, when gPARAMS02.PagoVigencia is "NO", the method picks a date range from the
' period's cut-off or regular dates, moves its start to the worker's last movement date when that
' date falls inside the range, and counts the worker's matching rows in a shared DataTable. The
' DAUS sum reads DIASF, DIASO, DIASP, DIASR and DIASS from the same CONCEPTOS, so those must be
' filled before it runs. Each method catches its own errors and shows them in a message box
' instead of passing them on.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.DATOS
Imports LORVAVEX.DATOS.DataManager
Imports LORVAVEX.NOMINA
Imports MinetraCore

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

#Region "DIAS DE AUSENTISMOS"



    ''' <summary>DINCAP</summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts the worker's incapacity days classified 'E'. No return type is declared and
        ' nothing is assigned to the function, so callers receive Nothing. The result exists only
        ' in CONCEPTOS("DINCAP").Cap1 and Total.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasIncapacidadesEG As Integer = 0

            ' A captured concept is never recalculated. Its Total is copied from the manually
            ' entered Cap1, so a captured value overrides whatever the incapacity table holds.
            If CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
                Exit Function
            End If

            ' When PagoVigencia is anything other than "NO", nothing is written and DINCAP keeps
            ' whatever Cap1 and Total it already had.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' "A" selects the period's cut-off dates for incapacities. Any other value uses
                ' the period's own start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                ' Moves the range start to the worker's last movement date when that date lies
                ' within the range, so earlier days are not counted. Example: a range of 01/03 to
                ' 15/03 with FechaUltimoMov 10/03 becomes 10/03 to 15/03. With FechaUltimoMov
                ' 20/02 it stays 01/03 to 15/03. The end date is never moved.
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If
                ' DataTable.Select filter: the trimmed worker key, FECHA between both dates
                ' inclusive, tipo 'I' and clasificacion 'E'. Both dates are written as dd/MM/yyyy
                ' text inside single quotes.
                Dim condicion As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='I') and " &
                                          "(clasificacion = 'E')"
                ' Each matching row counts as one day, so the result is a row count. Two rows on
                ' the same date count as two days, and no match gives 0.
                DiasIncapacidadesEG = gdtINCAPACIDADES.Select(condicion).Length

                ' Caps the count at 6 only when the trimmed ClaveTipoNomina is "1". For example, 8
                ' matching rows give 6 for that payroll type and 8 for any other.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasIncapacidadesEG > 6 Then
                    DiasIncapacidadesEG = 6
                End If
                ' Cap1 and Total both receive the computed count, so anything reading either value
                ' sees the same number.
                CONCEPTOS("DINCAP").Cap1 = DiasIncapacidadesEG
                CONCEPTOS("DINCAP").Total = DiasIncapacidadesEG

            End If

        Catch ex As Exception
            ' The error is shown with the method name and then swallowed. The caller continues,
            ' and the concept keeps any value already assigned.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>DIASM</summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same steps as the DINCAP calculation, but it counts incapacity rows classified 'M' and
        ' writes them to DIASM.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasIncapacidadesM As Integer = 0

            If CONCEPTOS("DIASM").Capturado Then
                CONCEPTOS("DIASM").Total = CONCEPTOS("DIASM").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' Uses the same TipoCorteIncapacidades switch as the other incapacity counts, so
                ' changing that parameter moves all three ranges together.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If
                ' Differs from the 'E' filter only in clasificacion 'M'.
                Dim condicion As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='I') and " &
                                          "(clasificacion = 'M')"
                DiasIncapacidadesM = gdtINCAPACIDADES.Select(condicion).Length

                ' The same cap of 6 for payroll type "1" applies to maternity days.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasIncapacidadesM > 6 Then
                    DiasIncapacidadesM = 6
                End If

                CONCEPTOS("DIASM").Cap1 = DiasIncapacidadesM
                CONCEPTOS("DIASM").Total = DiasIncapacidadesM

            End If

        Catch ex As Exception
            ' Errors are shown and swallowed, as in the other calculations.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>DIAST</summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same steps as the other incapacity counts, applied to rows classified 'T' and written to
        ' DIAST.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasIncapacidadesT As Integer = 0

            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' The incapacity cut-off switch again decides between cut-off and regular period
                ' dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If
                ' Only the clasificacion value 'T' distinguishes this filter from the other two
                ' incapacity filters.
                Dim condicion As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='I') and " &
                                          "(clasificacion = 'T')"
                DiasIncapacidadesT = gdtINCAPACIDADES.Select(condicion).Length

                ' Payroll type "1" limits the count to 6.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasIncapacidadesT > 6 Then
                    DiasIncapacidadesT = 6
                End If

                ' Both Cap1 and Total are set, like the other incapacity concepts.
                CONCEPTOS("DIAST").Cap1 = DiasIncapacidadesT
                CONCEPTOS("DIAST").Total = DiasIncapacidadesT

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>DIASO</summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo 'O' in gdtFALTAS. It differs from the incapacity counts in three
        ' ways: the table, the column names cve146 and fha194, and the use of TipoCorteAusentismo
        ' instead of TipoCorteIncapacidades.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasPermisoSolidario As Integer = 0

            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' TipoCorteAusentismo is the cut-off switch shared by every absence-table count in
                ' this region, so changing it shifts DIASO, DIASP, DIASR, DIASS, DIASC, DDESC and
                ' DIASX together.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                ' Same last-movement clamp as elsewhere: only the start date can move, and only
                ' when FechaUltimoMov is within the chosen range.
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If
                ' The gdtFALTAS filter has no classification part. Only the worker key, the
                ' inclusive date range and the tipo letter select rows.
                Dim condicion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='O')"
                ' The number of matching rows becomes the number of days.
                DiasPermisoSolidario = gdtFALTAS.Select(condicion).Length

                ' Caps at 6 for payroll type "1", as in the incapacity counts.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasPermisoSolidario > 6 Then
                    DiasPermisoSolidario = 6
                End If

                ' Cap1 is written as well as Total, because the DAUS sum adds both values.
                CONCEPTOS("DIASO").Cap1 = DiasPermisoSolidario
                CONCEPTOS("DIASO").Total = DiasPermisoSolidario

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>DIASP</summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo 'P' in gdtFALTAS and writes them to DIASP. The rest follows the
        ' DIASO pattern.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasPermisoSinSueldo As Integer = 0

            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' Uses the absence cut-off switch, not the incapacity one.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If

                ' Same filter as the other gdtFALTAS counts, with tipo 'P'.
                Dim condicion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='P')"
                ' Every matching row is one day.
                DiasPermisoSinSueldo = gdtFALTAS.Select(condicion).Length


                ' Payroll type "1" is capped at 6.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasPermisoSinSueldo > 6 Then
                    DiasPermisoSinSueldo = 6
                End If

                ' DIASP Cap1 and Total both feed the DAUS sum.
                CONCEPTOS("DIASP").Cap1 = DiasPermisoSinSueldo
                CONCEPTOS("DIASP").Total = DiasPermisoSinSueldo
            End If

        Catch ex As Exception
            ' Errors are shown and swallowed, so DIASP may keep an earlier value.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>DIASR</summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo 'R' in gdtFALTAS and stores them in DIASR, following the same
        ' pattern.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasRetardo As Integer = 0

            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' The absence cut-off switch chooses the date range.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If
                ' Same filter shape with tipo 'R'.
                Dim condicion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='R')"
                DiasRetardo = gdtFALTAS.Select(condicion).Length

                ' Capped at 6 for payroll type "1".
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasRetardo > 6 Then
                    DiasRetardo = 6
                End If

                ' Both fields are written, so DAUS includes the count in both of its sums.
                CONCEPTOS("DIASR").Cap1 = DiasRetardo
                CONCEPTOS("DIASR").Total = DiasRetardo

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

    ''' <summary>DIASS</summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo 'S' in gdtFALTAS and stores them in DIASS, following the same
        ' pattern.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasSuspendido As Integer = 0

            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' The absence cut-off switch chooses the date range.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If
                ' Same filter shape with tipo 'S'.
                Dim condicion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='S')"
                DiasSuspendido = gdtFALTAS.Select(condicion).Length

                ' Capped at 6 for payroll type "1".
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasSuspendido > 6 Then
                    DiasSuspendido = 6
                End If

                ' Both fields are set for the DAUS sum.
                CONCEPTOS("DIASS").Cap1 = DiasSuspendido
                CONCEPTOS("DIASS").Total = DiasSuspendido

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>DAUS</summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Combines five day concepts into DAUS. There is no Capturado check, so DAUS is recomputed
        ' whenever PagoVigencia is "NO", even if it was entered by hand.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO


            ' With PagoVigencia other than "NO", DAUS is left as it was.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If
                ' Adds the Cap1 values of DIASF, DIASO, DIASP, DIASR and DIASS. Example: 2 + 0 + 1
                ' + 3 + 0 gives a DAUS Cap1 of 6. The incapacity, vacation and DIASC/DDESC/DIASX
                ' days are not part of this sum.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                ' Totals are summed separately from Cap1. For a captured concept, Total equals
                ' Cap1, so it adds the same amount to both sums.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            ' An error, such as a missing concept key, is shown and leaves DAUS unchanged.
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function


    ''' <summary>DPE</summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The locals are assigned outside the Try block. Unlike the other calculations in this
        ' region, this method is not Overridable.
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Dim PERIODO As CLS_PERIODO = mPERIODO
        Dim DIASPE As Integer = 0

        Try
            ' A captured DPE keeps its Cap1 as its Total and skips the count.
            If CONCEPTOS("DPE").Capturado Then
                CONCEPTOS("DPE").Total = CONCEPTOS("DPE").Cap1
                Exit Function
            End If

            ' Reads the worker's own absence table from GetAusentismos instead of a global table.
            ' When it returns Nothing, DIASPE stays 0 and Total becomes 0.
            Dim tAUSENTISMOS As DataTable = TRABAJADOR.GetAusentismos
            If tAUSENTISMOS IsNot Nothing Then
                ' This filter differs from the others in several ways. It uses #MM/dd/yyyy# date
                ' literals and always uses the period's regular dates. It has no cut-off switch,
                ' no last-movement clamp and no PagoVigencia condition.
                Dim condicion As String = _
                    "(fecha_ausentismo>=" & "#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#" & ") AND " & _
                    "(fecha_ausentismo<=" & "#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#" & ") AND " & _
                    "(tipo_ausentismo IN ('PE'))"
                ' The count of 'PE' rows within the period is the number of special-permission
                ' days.
                DIASPE = tAUSENTISMOS.Select(condicion).Length
            End If

            ' Only Total is written. Cap1 is left as it was, and no cap of 6 applies.
            CONCEPTOS("DPE").Total = DIASPE

        Catch ex As Exception
            ' Errors are shown and swallowed. Total is set only when the count succeeds.
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>DIASC</summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo 'C' in gdtAUSENTISMOSc. It uses the same date range logic as the
        ' gdtFALTAS counts but reads a different table.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasPermisoConSueldo As Integer = 0

            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' The absence cut-off switch selects the range.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If

                ' The filter has the same shape as the gdtFALTAS ones, applied to gdtAUSENTISMOSc
                ' with tipo 'C'.
                Dim condicion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='C')"
                ' Each matching row is one day of paid permission.
                DiasPermisoConSueldo = gdtAUSENTISMOSc.Select(condicion).Length

                ' Only Total is written, with no cap for payroll type "1". Cap1 keeps its previous
                ' value.
                CONCEPTOS("DIASC").Total = DiasPermisoConSueldo

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>DDESC</summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rest days as rows of tipo 'D' in gdtAUSENTISMOSc.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasDeDescanso As Integer = 0

            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' The absence cut-off switch selects the range.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If
                ' The filter is the same as for DIASC except that tipo is 'D'.
                Dim condicion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='D')"
                ' The row count becomes the number of rest days.
                DiasDeDescanso = gdtAUSENTISMOSc.Select(condicion).Length

                ' As with DIASC, only Total is set and the count is not capped.
                CONCEPTOS("DDESC").Total = DiasDeDescanso

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function

    ''' <summary>DIASX</summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo 'X' in gdtAUSENTISMOSc for DIASX, using the same steps as DDESC.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasDescansoXVacaciones As Integer = 0

            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date
                ' The absence cut-off switch selects the range.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                    FechaInicial = TRABAJADOR.FechaUltimoMov
                End If

                ' Same filter with tipo 'X'.
                Dim condicion As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " &
                                          "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                          "fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                          "(tipo ='X')"
                ' One day per matching row.
                DiasDescansoXVacaciones = gdtAUSENTISMOSc.Select(condicion).Length

                ' Only Total is written, with no cap.
                CONCEPTOS("DIASX").Total = DiasDescansoXVacaciones

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>DVAC</summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts vacation days from gdtVACACIONES.
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasDeVacaciones As Integer = 0

            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                Exit Function
            End If

            ' There is no PagoVigencia condition here. An uncaptured DVAC is always recounted,
            ' whatever that parameter holds.
            Dim FechaInicial As Date
            Dim FechaFinal As Date
            ' TipoCorteVacaciones is a separate cut-off switch. "A" uses the cut-off dates, and
            ' any other value uses the regular period dates.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                FechaInicial = PERIODO.FechaCorteInicial
                FechaFinal = PERIODO.FechaCorteFinal
            Else
                FechaInicial = PERIODO.FechaInicial
                FechaFinal = PERIODO.FechaFinal
            End If
            ' The same last-movement clamp moves the start date when FechaUltimoMov falls within
            ' the range.
            If (TRABAJADOR.FechaUltimoMov >= FechaInicial) And (TRABAJADOR.FechaUltimoMov <= FechaFinal) Then
                FechaInicial = TRABAJADOR.FechaUltimoMov
            End If

            ' Vacation rows are selected by CLAVE_AUSENTISMO 'V' rather than a tipo column, with
            ' FECHA as the inclusive date range.
            Dim condicion As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " &
                                      "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and " &
                                      "FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and " &
                                      "(CLAVE_AUSENTISMO ='V')"
            ' Every matching row is one vacation day. There is no cap for payroll type "1", and
            ' only Total receives the count.
            DiasDeVacaciones = gdtVACACIONES.Select(condicion).Length
            CONCEPTOS("DVAC").Total = DiasDeVacaciones

        Catch ex As Exception
            ' Errors are shown and swallowed, so DVAC keeps any earlier Total.
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function

#End Region

End Class
