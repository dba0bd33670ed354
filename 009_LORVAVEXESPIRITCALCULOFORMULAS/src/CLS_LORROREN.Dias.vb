' Computes per-worker day counts for payroll concepts: incapacities, several kinds of absence,
' rest days and vacation days. The counts come from rows in the shared global tables
' gdtINCAPACIDADES, gdtFALTAS, gdtAUSENTISMOSc and gdtVACACIONES. Each method reads a worker, a
' period and the concept collection, and writes its result into Cap1 and/or Total of one concept
' instead of returning it; the functions have no As clause and assign no return value, so each
' yields Nothing. For most concepts a manually captured value wins; otherwise, when
' gPARAMS02.PagoVigencia is "NO", rows are counted in a date window taken from the period's cutoff
' or regular dates, with the start moved up to the worker's last movement date when that date
' falls inside the window. c_DAUS_DiasDeAusentismos only adds up DIASF, DIASO, DIASP, DIASR and
' DIASS, so it must run after those concepts are filled for the same worker and period.
Imports System
Imports System.Data
Imports System.Windows.Forms
Partial Public Class CLS_LORROREN
    Implements I_FORMULARIO

#Region "Deducciones"

#Region "Percepciones"
    ''' <summary>
    ''' Counts incapacity rows with clasificacion 'E' for the worker inside the chosen window, caps
    ''' the count by period category, and stores it in both Cap1 and Total of DINCAP.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0
            ' A captured concept keeps the user's Cap1 as its Total, and no table lookup happens
            ' at all.
            If CON("DINCAP").Capturado = True Then
                CON("DINCAP").Total = CON("DINCAP").Cap1
            Else
                ' When PagoVigencia is anything other than "NO", DINCAP is left untouched, so it
                ' keeps whatever Cap1 and Total it already had.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    ' Incapacities follow their own cutoff setting, TipoCorteIncapacidades, which
                    ' is separate from the one the absence concepts use. "A" selects the cutoff
                    ' dates and any other value selects the regular period dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    ' The window is inclusive at both ends. Example: window 01–15 with a last
                    ' movement on the 10th gives a count over 10–15; a last movement on the 20th,
                    ' or one before the 1st, leaves 01–15 unchanged.
                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If

                    ' The worker key is trimmed before matching. Both date bounds are inclusive
                    ' and written as dd/MM/yyyy literals, and only rows with tipo 'I' and the 'E'
                    ' classification qualify.
                    strFILTRO = "(CLAVE_TRABAJADOR='" & TRA.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                    ' Each matching row adds one day, so the result is a row count rather than a
                    ' sum of any column. If no rows match, the count is 0.
                    dv = gdtINCAPACIDADES.Select(strFILTRO).Length


                    ' For a period whose Categoria starts with "S", at most 6 days are kept.
                    ' Example: 8 matching rows give 6, while 5 rows stay 5.
                    If Mid(PER.Categoria, 1, 1) = "S" And dv > 6 Then
                        dv = 6
                    End If

                    ' For a period whose Categoria starts with "Q", the cap is 15, but only for a
                    ' worker with CategoriaFactor "C" and only when PagoConfianza is True.
                    ' Example: 17 rows become 15; with any of these conditions false, all 17 are
                    ' kept.
                    If Mid(PER.Categoria, 1, 1) = "Q" And TRA.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And dv > 15 Then
                        dv = 15
                    End If
                    ' Writing both Cap1 and Total keeps the computed value visible as if it had
                    ' been captured, so later readers of either field see the same number.
                    CON("DINCAP").Cap1 = dv
                    CON("DINCAP").Total = dv
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a missing concept key or a bad filter, is only shown in a
            ' message box; the concept keeps whatever values were written before the error.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as the DINCAP method, but it counts incapacity rows with clasificacion 'M'
    ''' and stores the result in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0
            If CON("DIASM").Capturado = True Then
                CON("DIASM").Total = CON("DIASM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If

                    ' Only the classification letter differs from the DINCAP filter. The same
                    ' window, the same 'I' tipo and the same caps apply.
                    strFILTRO = "(CLAVE_TRABAJADOR='" & TRA.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                    dv = gdtINCAPACIDADES.Select(strFILTRO).Length


                    If Mid(PER.Categoria, 1, 1) = "S" And dv > 6 Then
                        dv = 6
                    End If

                    If Mid(PER.Categoria, 1, 1) = "Q" And TRA.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And dv > 15 Then
                        dv = 15
                    End If
                    CON("DIASM").Cap1 = dv
                    CON("DIASM").Total = dv
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as the DINCAP method, but it counts incapacity rows with clasificacion 'T'
    ''' and stores the result in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0
            If CON("DIAST").Capturado = True Then
                CON("DIAST").Total = CON("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If

                    ' The 'T' classification is the only difference in the filter; the window and
                    ' caps match the other incapacity counts.
                    strFILTRO = "(CLAVE_TRABAJADOR='" & TRA.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    dv = gdtINCAPACIDADES.Select(strFILTRO).Length


                    If Mid(PER.Categoria, 1, 1) = "S" And dv > 6 Then
                        dv = 6
                    End If

                    If Mid(PER.Categoria, 1, 1) = "Q" And TRA.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And dv > 15 Then
                        dv = 15
                    End If
                    CON("DIAST").Cap1 = dv
                    CON("DIAST").Total = dv
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'O' for the worker in the absence window and stores the count
    ''' in both Cap1 and Total of DIASO, which c_DAUS_DiasDeAusentismos later adds up.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0

            If CON("DIASO").Capturado = True Then
                CON("DIASO").Total = CON("DIASO").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    ' Absence concepts use TipoCorteAusentismo rather than the incapacity setting,
                    ' so the two kinds of count can use different windows within the same period.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If

                    ' This table keys the worker by cve146 and the date by fha194, unlike the
                    ' incapacity table. The bounds are inclusive, and tipo selects the absence
                    ' kind.
                    strFILTRO = "(cve146='" & TRA.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='O')"
                    dv = gdtFALTAS.Select(strFILTRO).Length

                    ' Here the cap depends on the worker's ClaveTipoNomina rather than the period
                    ' category. A trimmed value of "1" limits the count to 6, so 9 rows become 6;
                    ' every other payroll type is left uncapped.
                    If TRA.ClaveTipoNomina.Trim = "1" And dv > 6 Then
                        dv = 6
                    End If

                    ' Both fields are set because c_DAUS_DiasDeAusentismos sums the Cap1 values
                    ' and the Total values separately.
                    CON("DIASO").Cap1 = dv
                    CON("DIASO").Total = dv
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same absence procedure as the DIASO method, counting gdtFALTAS rows of tipo 'P' into DIASP,
    ''' with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0

            If CON("DIASP").Capturado = True Then
                CON("DIASP").Total = CON("DIASP").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If

                    strFILTRO = "(cve146='" & TRA.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='P')"
                    dv = gdtFALTAS.Select(strFILTRO).Length

                    If TRA.ClaveTipoNomina.Trim = "1" And dv > 6 Then
                        dv = 6
                    End If

                    CON("DIASP").Cap1 = dv
                    CON("DIASP").Total = dv
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same absence procedure as the DIASO method, counting gdtFALTAS rows of tipo 'R' into DIASR,
    ''' with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0

            If CON("DIASR").Capturado = True Then
                CON("DIASR").Total = CON("DIASR").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If

                    strFILTRO = "(cve146='" & TRA.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='R')"
                    dv = gdtFALTAS.Select(strFILTRO).Length

                    If TRA.ClaveTipoNomina.Trim = "1" And dv > 6 Then
                        dv = 6
                    End If

                    CON("DIASR").Cap1 = dv
                    CON("DIASR").Total = dv
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same absence procedure as the DIASO method, counting gdtFALTAS rows of tipo 'S' into DIASS,
    ''' with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0

            If CON("DIASS").Capturado = True Then
                CON("DIASS").Total = CON("DIASS").Cap1

            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If

                    strFILTRO = "(cve146='" & TRA.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='S')"
                    dv = gdtFALTAS.Select(strFILTRO).Length

                    If TRA.ClaveTipoNomina.Trim = "1" And dv > 6 Then
                        dv = 6
                    End If

                    CON("DIASS").Cap1 = dv
                    CON("DIASS").Total = dv
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Totals the absence concepts into DAUS. It reads values already stored by the individual day
    ''' methods and queries no table itself.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO

            ' DAUS has no Capturado branch, so while PagoVigencia is "NO" it is always recomputed
            ' and any captured value is overwritten. Under any other setting it is left as it was.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FI As DateTime
                Dim FF As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FI = PER.FechaCorteInicial
                    FF = PER.FechaCorteFinal
                Else
                    FI = PER.FechaInicial
                    FF = PER.FechaFinal
                End If

                If TRA.FechaUltimoMov >= FI And TRA.FechaUltimoMov <= FF Then
                    FI = TRA.FechaUltimoMov
                End If

                ' The Cap1 sum includes DIASF, which none of these methods sets, so its value must
                ' already be present. Example: DIASF 1, DIASO 0, DIASP 2, DIASR 0, DIASS 1 gives
                ' 4.
                CON("DAUS").Cap1 = CON("DIASF").Cap1 + CON("DIASO").Cap1 + CON("DIASP").Cap1 + CON("DIASR").Cap1 + CON("DIASS").Cap1
                ' Total is summed separately from Cap1. For a concept that was captured, Total
                ' equals its Cap1, so both sums agree unless some other code changed one field of
                ' a concept.
                CON("DAUS").Total = CON("DIASF").Total + CON("DIASO").Total + CON("DIASP").Total + CON("DIASR").Total + CON("DIASS").Total
            End If


        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''DIAS SEGUN TABLA INDIVIDUAL DE AUSENTISMOS
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rows of tipo 'C' in gdtAUSENTISMOSc, using the same absence window as the
        ' gdtFALTAS methods. No cap is applied to this count.
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0

            ' As with the other concepts, a captured Cap1 becomes the Total.
            If CON("DIASC").Capturado = True Then
                CON("DIASC").Total = CON("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If
                    strFILTRO = "(cve146='" & TRA.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' Each matching row counts as one day. Unlike the gdtFALTAS counts, no
                    ' payroll-type cap is applied here.
                    dv = gdtAUSENTISMOSc.Select(strFILTRO).Length
                    ' Only Total is written, so Cap1 keeps its previous value and can differ from
                    ' Total after this method runs.
                    CON("DIASC").Total = dv

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'D' in the absence window and writes the count only to
    ''' DDESC's Total, with no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0

            If CON("DDESC").Capturado = True Then
                CON("DDESC").Total = CON("DDESC").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If

                    strFILTRO = "(cve146='" & TRA.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='D')"
                    ' Every matching row counts as one rest day. Zero matches give a Total of 0.
                    dv = gdtAUSENTISMOSc.Select(strFILTRO).Length

                    ' Cap1 is left unchanged here, just as in the DIASC method.
                    CON("DDESC").Total = dv

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'X' in the absence window and writes the count only to
    ''' DIASX's Total, with no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0

            If CON("DIASX").Capturado = True Then
                CON("DIASX").Total = CON("DIASX").Cap1

            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim strFILTRO As String
                    Dim fi As DateTime
                    Dim ff As DateTime

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fi = PER.FechaCorteInicial
                        ff = PER.FechaCorteFinal
                    Else
                        fi = PER.FechaInicial
                        ff = PER.FechaFinal
                    End If

                    If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                        fi = TRA.FechaUltimoMov
                    End If

                    strFILTRO = "(cve146='" & TRA.Clave.Trim & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='X')"
                    ' The window is the same one the other gdtAUSENTISMOSc counts use, so their
                    ' results cover the same dates for a given worker and period.
                    dv = gdtAUSENTISMOSc.Select(strFILTRO).Length

                    CON("DIASX").Total = dv

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' and writes the count only to DVAC's
    ''' Total. Unlike every other method here, it does not check PagoVigencia, so the count runs
    ''' whenever DVAC is not captured.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim CON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PER As CLS_PERIODO = mPERIODO
            Dim dv As Integer
            dv = 0

            If CON("DVAC").Capturado = True Then
                CON("DVAC").Total = CON("DVAC").Cap1

            Else

                Dim strFILTRO As String
                Dim fi As DateTime
                Dim ff As DateTime

                ' Vacations have their own cutoff setting, TipoCorteVacaciones. "A" selects the
                ' cutoff dates and any other value selects the regular period dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    fi = PER.FechaCorteInicial
                    ff = PER.FechaCorteFinal
                Else
                    fi = PER.FechaInicial
                    ff = PER.FechaFinal
                End If

                ' The same last-movement adjustment applies: a movement date inside the window
                ' becomes the window's start.
                If TRA.FechaUltimoMov >= fi And TRA.FechaUltimoMov <= ff Then
                    fi = TRA.FechaUltimoMov
                End If

                ' This table uses CLAVE_TRABAJADOR and FECHA like the incapacity table, but it
                ' selects by CLAVE_AUSENTISMO instead of tipo.
                strFILTRO = "(CLAVE_TRABAJADOR='" & TRA.Clave.Trim & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                ' The row count becomes the number of vacation days, and no cap is applied for any
                ' category or payroll type.
                dv = gdtVACACIONES.Select(strFILTRO).Length

                ' Only Total is written, so a previously stored Cap1 is kept.
                CON("DVAC").Total = dv

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

#End Region
End Class
