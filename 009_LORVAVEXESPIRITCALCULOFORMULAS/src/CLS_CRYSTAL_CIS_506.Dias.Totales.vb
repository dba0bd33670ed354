' Works out day counts for absence-type payroll concepts of one worker in one period and folds
' them into the payroll-day total. Most counting functions build a filter from the worker key, a
' date window and a one-letter type code, run it against a global DataTable, and store the number
' of matching rows in the concept's Cap1 and/or Total. c_DAUS_DiasDeAusentismos and
' c_DNOM_DiasDeNomina read the Totals those functions leave in the same CLS_COLLECTION_CONCEPTOS,
' so the counters have to run first for their days to be subtracted; c_49_PREVISION_SOCIAL_ in
' turn reads DNOM. A concept marked Capturado keeps its typed-in Cap1 instead of being counted.
' Each function catches its own exceptions, shows the message in a MessageBox and, having no
' Return, yields Nothing.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports MinetraLogic
Imports LORVAVEX.ESPIRIT.Nomina.Catalogo
Imports LORVAVEX.ESPIRIT.Nomina.Operaciones

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO

#Region "Ausentismos"

    ''' <summary>
    ''' Counts rows of gdtINCAPACIDADES with tipo 'I' and clasificacion 'T' in the worker's window
    ''' and stores the count, capped by period category, in both Cap1 and Total of DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    ' Members written with a bare dot inside this block resolve to mPERIODO, the
                    ' innermost With; the outer With blocks on the worker and the concepts are not
                    ' used through the dot.
                    With mPERIODO

                        Dim mOK As Integer = 0

                        ' A captured value wins: Total is copied from the typed Cap1 and no lookup
                        ' is done.
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then

                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            ' The count runs only when PagoVigencia is "NO"; with any other value
                            ' Cap1 and Total are left as they were.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCOND As String

                                Dim mFECHA_INIC As Date
                                Dim mFECHA_FINAL As Date


                                ' Incapacity days have their own cut-type parameter,
                                ' TipoCorteIncapacidades; "A" selects the period's cut dates, any
                                ' other value its ordinary start and end dates.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFECHA_INIC = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INIC = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                ' When the worker's FechaUltimoMov falls inside the window, the
                                ' window start moves up to it, so rows dated before that movement
                                ' are not counted; a date outside the window leaves the start
                                ' unchanged.
                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov

                                ' Both ends of the date range are inclusive and the dates are
                                ' written as dd/MM/yyyy text inside the filter expression.
                                mCOND = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and " &
                                         "(FECHA>='" & Format(mFECHA_INIC, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

                                ' Each matching row counts as one day, so the result is simply the
                                ' number of rows returned by Select.
                                mOK = gdtINCAPACIDADES.Select(mCOND).Length

                                ' Caps the count by the first character of the period category,
                                ' e.g. 8 matching rows in an "S" period become 6.
                                If (Mid(mPERIODO.Categoria, 1, 1) = "S") And (mOK > 6) Then mOK = 6

                                ' In a "Q" period the cap is 15, but only for workers whose
                                ' CategoriaFactor is "C" and only when PagoConfianza is on; 18
                                ' rows then become 15, otherwise the full 18 stay.
                                If (Mid(mPERIODO.Categoria, 1, 1) = "Q") And (mTRABAJADOR.CategoriaFactor = "C") And (gPARAMS02.PagoConfianza = True) And (mOK > 15) Then mOK = 15

                                ' Cap1 is overwritten with the computed count so later steps that
                                ' sum Cap1 values see the same number as Total.
                                mCONCEPTOS.Item("DIAST").Cap1 = mOK
                                mCONCEPTOS.Item("DIAST").Total = mOK

                            End If

                        End If

                    End With

                End With

            End With


        Catch ex As Exception

            ' The error is only shown; DIAST keeps whatever values were set before the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as DIAST but over gdtFALTAS with tipo 'O', using TipoCorteAusentismo for the
    ''' window and writing both Cap1 and Total of DIASO.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        Dim mOK As Integer = 0

                        If mCONCEPTOS.Item("DIASO").Capturado = True Then

                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCOND As String

                                Dim mFECHA_INIC As Date
                                Dim mFECHA_FINAL As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INIC = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INIC = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov

                                mCOND = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFECHA_INIC, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='O')"
                                mOK = gdtFALTAS.Select(mCOND).Length
                                ' Only payroll type "1" is capped, at 6 days; e.g. 9 rows become 6
                                ' there, while any other payroll type keeps 9.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim() = "1") And (mOK > 6) Then mOK = 6

                                mCONCEPTOS.Item("DIASO").Cap1 = mOK
                                mCONCEPTOS.Item("DIASO").Total = mOK
                            End If

                        End If

                    End With
                End With

            End With


        Catch ex As Exception

            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'P' into DIASP, following the same window, cap and
    ''' Cap1/Total rules as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        Dim mOK As Integer = 0

                        If mCONCEPTOS.Item("DIASP").Capturado = True Then

                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCOND As String

                                Dim mFECHA_INIC As Date
                                Dim mFECHA_FINAL As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INIC = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INIC = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov

                                mCOND = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFECHA_INIC, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='P')"
                                mOK = gdtFALTAS.Select(mCOND).Length
                                If (mTRABAJADOR.ClaveTipoNomina.Trim() = "1") And (mOK > 6) Then mOK = 6

                                mCONCEPTOS.Item("DIASP").Cap1 = mOK
                                mCONCEPTOS.Item("DIASP").Total = mOK

                            End If

                        End If
                    End With

                End With

            End With


        Catch ex As Exception

            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'R' into DIASR, following the same window, cap and
    ''' Cap1/Total rules as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        Dim mOK As Integer = 0

                        If mCONCEPTOS.Item("DIASR").Capturado = True Then

                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCOND As String

                                Dim mFECHA_INIC As Date
                                Dim mFECHA_FINAL As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INIC = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INIC = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov

                                mCOND = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFECHA_INIC, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='R')"
                                mOK = gdtFALTAS.Select(mCOND).Length
                                If (mTRABAJADOR.ClaveTipoNomina.Trim() = "1") And (mOK > 6) Then mOK = 6

                                mCONCEPTOS.Item("DIASR").Cap1 = mOK
                                mCONCEPTOS.Item("DIASR").Total = mOK

                            End If

                        End If

                    End With
                End With

            End With


        Catch ex As Exception

            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows with tipo 'S' into DIASS, following the same window, cap and
    ''' Cap1/Total rules as DIASO.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        Dim mOK As Integer = 0

                        If mCONCEPTOS.Item("DIASS").Capturado = True Then

                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCOND As String

                                Dim mFECHA_INIC As Date
                                Dim mFECHA_FINAL As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INIC = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INIC = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov

                                mCOND = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFECHA_INIC, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='S')"
                                mOK = gdtFALTAS.Select(mCOND).Length
                                If (mTRABAJADOR.ClaveTipoNomina.Trim() = "1") And (mOK > 6) Then mOK = 6

                                mCONCEPTOS.Item("DIASS").Cap1 = mOK
                                mCONCEPTOS.Item("DIASS").Total = mOK

                            End If

                        End If

                    End With
                End With

            End With


        Catch ex As Exception

            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the five concepts DIASF, DIASO, DIASP, DIASR and DIASS into DAUS; it queries no table
    ''' and ignores the Capturado flag of DAUS.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        ' With PagoVigencia other than "NO", DAUS is not touched here.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFECHA_INIC As Date
                            Dim mFECHA_FINAL As Date


                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_INIC = .FechaCorteInicial
                                mFECHA_FINAL = .FechaCorteFinal
                            Else
                                mFECHA_INIC = .FechaInicial
                                mFECHA_FINAL = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov

                            ' The dates computed above play no part in the sum; Cap1 and Total of
                            ' DAUS are summed separately from the matching fields, e.g. Totals 1,
                            ' 0, 2, 0, 1 give DAUS.Total = 4.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 +
                                mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 +
                                mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1


                            ' This DAUS leaves out DINCAP, DIASM and DIAST; the non-vigencia
                            ' branch of c_DNOM_DiasDeNomina recomputes DAUS with those included
                            ' and overwrites this value.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total +
                                mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total +
                                mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total


                        End If

                    End With

                End With

            End With


        Catch ex As Exception

            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'C' into DIASC; unlike the gdtFALTAS counters there is
    ''' no cap and only Total is written, so a prior Cap1 remains.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim mOK As Integer = 0

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        ' A captured DIASC copies Cap1 to Total and skips the lookup.
                        If mCONCEPTOS.Item("DIASC").Capturado = True Then

                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCOND As String

                                Dim mFECHA_INIC As Date
                                Dim mFECHA_FINAL As Date


                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INIC = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INIC = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If


                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov


                                mCOND = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFECHA_INIC, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
                                ' Rows come from gdtAUSENTISMOSc rather than gdtFALTAS, with the
                                ' same cve146 and fha194 columns.
                                mOK = gdtAUSENTISMOSc.Select(mCOND).Length

                                ' c_DNOM_DiasDeNomina subtracts this Total from the payroll days
                                ' along with DVAC.
                                mCONCEPTOS.Item("DIASC").Total = mOK


                            End If
                        End If

                    End With

                End With

            End With


        Catch ex As Exception

            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'D' into DDESC.Total, uncapped, with the same capture
    ''' and window rules as DIASC; c_DNOM_DiasDeNomina does not read DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim mOK As Integer = 0

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        If mCONCEPTOS.Item("DDESC").Capturado = True Then

                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1

                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mCOND As String
                                Dim mFECHA_INIC As Date
                                Dim mFECHA_FINAL As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INIC = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INIC = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov

                                mCOND = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFECHA_INIC, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='D')"
                                ' The count is taken as is; there is no cap for rest days.
                                mOK = gdtAUSENTISMOSc.Select(mCOND).Length

                                mCONCEPTOS.Item("DDESC").Total = mOK

                            End If
                        End If

                    End With

                End With

            End With


        Catch ex As Exception

            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'X' into DIASX.Total, uncapped, with the same capture
    ''' and window rules as DIASC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim mOK As Integer = 0

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        If mCONCEPTOS.Item("DIASX").Capturado = True Then

                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCOND As String

                                Dim mFECHA_INIC As Date
                                Dim mFECHA_FINAL As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHA_INIC = .FechaCorteInicial
                                    mFECHA_FINAL = .FechaCorteFinal
                                Else
                                    mFECHA_INIC = .FechaInicial
                                    mFECHA_FINAL = .FechaFinal
                                End If

                                If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov

                                mCOND = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFECHA_INIC, "dd/MM/yyyy") & "' and fha194<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                                mOK = gdtAUSENTISMOSc.Select(mCOND).Length

                                mCONCEPTOS.Item("DIASX").Total = mOK

                            End If

                        End If

                    End With

                End With


            End With


        Catch ex As Exception

            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows for the worker in gdtVACACIONES and writes the count to DVAC.Total.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mOk As Integer = 0

            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        ' A captured DVAC copies Cap1 to Total without querying the table.
                        If mCONCEPTOS.Item("DVAC").Capturado = True Then

                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1

                        Else
                            ' Unlike the absence counters, this count does not depend on
                            ' PagoVigencia; it runs whenever DVAC is not captured.
                            Dim mCOND As String

                            Dim mFECHA_INIC As Date
                            Dim mFECHA_FINAL As Date

                            ' Vacations use their own cut-type parameter, TipoCorteVacaciones,
                            ' with the same "A" rule as the others.
                            If gPARAMS02.TipoCorteVacaciones = "A" Then
                                mFECHA_INIC = .FechaCorteInicial
                                mFECHA_FINAL = .FechaCorteFinal
                            Else
                                mFECHA_INIC = .FechaInicial
                                mFECHA_FINAL = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_INIC) And (mTRABAJADOR.FechaUltimoMov <= mFECHA_FINAL) Then mFECHA_INIC = mTRABAJADOR.FechaUltimoMov

                            ' The filter uses gdtVACACIONES column names (CLAVE_TRABAJADOR, FECHA,
                            ' CLAVE_AUSENTISMO) and selects only rows with absence key 'V'.
                            mCOND = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(mFECHA_INIC, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFECHA_FINAL, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                            mOk = gdtVACACIONES.Select(mCOND).Length

                            ' Only Total is written, and c_DIAS_DiasVacaciones also writes
                            ' DVAC.Total, so whichever of the two runs last decides the value DNOM
                            ' subtracts.
                            mCONCEPTOS.Item("DVAC").Total = mOk

                        End If

                    End With

                End With

            End With


        Catch ex As Exception

            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

#End Region

#Region "Operaciones"

    ''' <summary>
    ''' Derives DNOM, the payroll days, from days worked, pending days SEPD, vacation and absence
    ''' Totals already computed in the collection, then clamps it at zero.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mTOT_AUS As Double
        Dim mTOT_AUS_GRUPO As Double
        Dim mTOT_NOM As Double
        Dim mTR As CLS_TRABAJADORc = Nothing
        Dim mCLS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        ' The accumulators start at zero; in the PagoVigencia "SI" branch they are not filled, so
        ' there the subtraction takes nothing off.
        mTOT_NOM = 0 : mTOT_AUS = 0 : mTOT_AUS_GRUPO = 0
        Try

            mTR = mTRABAJADOR
            mCLS_CONCEPTOS = mCONCEPTOS

            With mCLS_CONCEPTOS
                ' A captured DNOM wins and is copied to DVIG.Total as well, so both concepts show
                ' the typed-in days.
                If .Item("DNOM").Capturado = True Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                Else
                    ' Next priority is a captured DVIG, whose Total becomes DNOM; DVIG.Total is
                    ' assumed set by whatever handled the capture.
                    If .Item("DVIG").Capturado = True Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                    ElseIf gPARAMS02.PagoVigencia = "SI" Then
                        ' In the vigencia branch DNOM comes to DiasTrabajados minus DVAC plus
                        ' SEPD, e.g. 15 - 3 + 1 = 13.
                        .Item("DNOM").Total = mTR.DiasTrabajados -
                                        .Item("DVAC").Total
                        mTOT_NOM = .Item("DNOM").Total
                        .Item("DNOM").Total = mTOT_NOM - (mTOT_AUS + mTOT_AUS_GRUPO) + .Item("SEPD").Total
                    Else
                        ' Days available start as days worked plus SEPD.
                        mTOT_NOM = mTR.DiasTrabajados + .Item("SEPD").Total
                        ' Vacation and paid-leave days are taken off first; the grouped absences
                        ' are removed later through DAUS.
                        mTOT_AUS = .Item("DVAC").Total + .Item("DIASC").Total
                        mTOT_AUS_GRUPO = (.Item("DIASF").Total + .Item("DINCAP").Total +
                            .Item("DIASM").Total + .Item("DIAST").Total +
                            .Item("DIASO").Total + .Item("DIASP").Total +
                            .Item("DIASR").Total + .Item("DIASS").Total)
                        ' Example: 15 worked, SEPD 0, DVAC 2, DIASC 1 gives 12.
                        .Item("DNOM").Total = mTOT_NOM - mTOT_AUS
                        ' This clamp comes before the absences are subtracted, so the final clamp
                        ' below is still needed.
                        If .Item("DNOM").Total < 0 Then
                            .Item("DNOM").Total = 0
                        End If


                        ' Cap1 of every absence concept is reset to its Total, so each Cap1 equals
                        ' the day count used here even when the counter wrote only Total.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total
                        ' DAUS here covers eight concepts, including DINCAP, DIASM and DIAST,
                        ' which c_DAUS_DiasDeAusentismos leaves out.
                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 +
                            .Item("DIASM").Cap1 + .Item("DIAST").Cap1 +
                            .Item("DIASF").Cap1 + .Item("DIASO").Cap1 +
                            .Item("DIASP").Cap1 + .Item("DIASR").Cap1 +
                            .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DINCAP").Total +
                            .Item("DIASM").Total + .Item("DIAST").Total +
                            .Item("DIASF").Total + .Item("DIASO").Total +
                            .Item("DIASP").Total + .Item("DIASR").Total +
                            .Item("DIASS").Total
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total +
                            .Item("DIASM").Total + .Item("DIAST").Total +
                            .Item("DIASO").Total + .Item("DIASP").Total +
                            .Item("DIASR").Total + .Item("DIASS").Total
                        ' Grouped absences come off last; continuing the example, 3 absence days
                        ' take 12 down to 9.
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                    End If
                End If
                ' The final clamp applies in every branch, including captured values, so DNOM
                ' never leaves this function negative.
                If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
            End With

        Catch ex As Exception

            ' The worker key is included in the message to show which worker failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up the Total of every perception whose key is listed in ConceptosPrevisionSocial
    ''' into concept 49, then copies the sum, limited to the computed wage amount, into EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            ' If the concept totals carry fractions, assigning their sum to this Integer rounds it
            ' to a whole number of days.
            Dim mTOTAL_NOMINA As Integer

            With mCONCEPTOS

                ' DNOM is expected to be computed already by c_DNOM_DiasDeNomina, so that function
                ' must run before this one.
                mTOTAL_NOMINA = .Item("DNOM").Total + .Item("DPEND").Total 'Se suma los dias pendientes de pago

                ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI" and
                ' SalarioMinimoDf otherwise, times the days, truncated toward zero; e.g. a rate of
                ' 100.5 over 15 days gives 1507.5, kept as 1507.
                Dim mMONTO_SUELDO As Double = Decimal.Truncate(CDec(CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mTOTAL_NOMINA))

                ' Walks every concept in the collection, not only those in the list; the filter
                ' below decides which ones are added.
                For Each mCONCEPT As CLS_CONCEPTO In mCONCEPTOS

                    Dim mCVE As String = mCONCEPT.Clave.Trim() & ","

                    ' InStr returns a position and the type test returns a Boolean. With
                    ' Option Strict Off, And turns True into -1 and False into 0, so the
                    ' result is the position when the type is "P" and 0 otherwise. A concept
                    ' counts only if its key appears as a whole comma-delimited entry of
                    ' ConceptosPrevisionSocial, so every key in that list, including the last,
                    ' must end with a comma.
                    If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mCVE) And (mCONCEPT.TipoConcepto.Trim() = "P")) <> 0 Then
                        ' The sum is added to whatever Total concept 49 already holds, since
                        ' nothing in this function sets it to zero first.
                        .Item("49").Total += mCONCEPT.Total
                    End If

                Next

                ' EX49 takes the accumulated total of 49, limited to mMONTO_SUELDO.
                .Item("EX49").Total = Math.Min(CDbl(.Item("49").Total), mMONTO_SUELDO)

            End With

        Catch ex As Exception

            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Sets DVAC.Total from the typed capture or from the worker's DiasVacaciones; the extra
    ''' collection parameters are not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("DVAC").Capturado = True Then

                        ' A captured zero does not overwrite Total, so an earlier DVAC.Total
                        ' survives when Cap1 is 0.
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If

                    Else


                        Dim mTotalVacaciones As Integer


                        ' The worker's own vacation-day count is used here instead of counting
                        ' rows in gdtVACACIONES as c_DVAC_DiasDeVacaciones does.
                        mTotalVacaciones = mTRABAJADOR.DiasVacaciones


                        ' Zero or negative values leave DVAC.Total unchanged, e.g. a count taken
                        ' earlier by c_DVAC_DiasDeVacaciones stays in place.
                        If mTotalVacaciones > 0 Then
                            .Item("DVAC").Total = mTotalVacaciones
                        End If
                    End If


                End With

            End With

        Catch ex As Exception
            ' The message names the function differently from its declaration, so search for this
            ' text when tracing a reported error.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
