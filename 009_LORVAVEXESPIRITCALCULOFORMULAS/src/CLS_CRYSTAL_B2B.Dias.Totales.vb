' Computes a worker's day-count concepts for a payroll period and writes them into the Total and
' Cap1 fields of the shared concept collection. The computed concepts are absence days by type,
' vacation days, payroll and effective days, the seventh-day share and a capped social-welfare
' sum. Most formulas first check the concept's Capturado flag; if it is set, they copy Cap1 to
' Total and return. Otherwise they count rows in the global DataTables gdtFALTAS, gdtAUSENTISMOSc
' or gdtVACACIONES, filtered by worker key, date range and type code. The global gPARAMS02
' switches behaviour: PagoVigencia "NO" enables absence counting, and the TipoCorte settings
' choose between cutoff dates and calendar dates. Later formulas read Totals stored by earlier
' ones (DVAC, DIAS*, SEPD, DNOM, DVIG), so the calling order decides the results, and each method
' shows exceptions in a message box instead of raising them.
Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO

#Region "Ausentismos"

    ''' <summary>
    ''' Counts the worker's type 'P' rows in gdtFALTAS within the absence range and stores that
    ''' count in both Cap1 and Total of DIASP. For example, with a period of 01/03 to 15/03, a last
    ''' movement on 10/03 and three matching rows dated 10/03 to 15/03, DIASP becomes 3.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mCantidadDias As Integer = 0
                        ' A set Capturado flag makes Cap1 the result, and no table lookup is done.
                        If .Item("DIASP").Capturado Then
                            .Item("DIASP").Total = .Item("DIASP").Cap1
                            Exit Function
                        End If
                        ' When PagoVigencia is anything other than "NO", nothing is computed and
                        ' DIASP keeps whatever Cap1 and Total it already held.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFALTAS As String
                            Dim mFechaInicio As Date, mFechaFinal As Date
                            ' "A" selects the period's cutoff dates; any other value falls back to
                            ' the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicio = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' If the worker's last movement lies inside the range, counting starts
                            ' on that date, so earlier rows are excluded. For example, a range of
                            ' 01/03 to 15/03 with a last movement on 10/03 counts only from 10/03
                            ' to 15/03.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicio = mTRABAJADOR.FechaUltimoMov
                            ' The DataTable.Select filter matches the trimmed worker key, dates
                            ' between start and end inclusive, and type 'P'. Each matching row
                            ' adds one to the day count.
                            mFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "P" & "')"
                            mCantidadDias = gdtFALTAS.Select(mFALTAS).Length

                            ' For ClaveTipoNomina "1" the count is capped at 6, so 8 matching rows
                            ' give 6; other payroll types are not capped.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantidadDias > 6 Then mCantidadDias = 6

                            ' Both fields are set because c_DAUS_DiasDeAusentismos sums the Cap1
                            ' values and the Total values separately.
                            .Item("DIASP").Cap1 = mCantidadDias
                            .Item("DIASP").Total = mCantidadDias

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as DIASP, but it counts type 'R' rows of gdtFALTAS into DIASR, with the same
    ''' 6-day cap for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mCantidadDias As Integer = 0
                        If .Item("DIASR").Capturado Then
                            .Item("DIASR").Total = .Item("DIASR").Cap1
                            Exit Function
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFALTAS As String
                            Dim mFechaInicio As Date, mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicio = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicio = mTRABAJADOR.FechaUltimoMov
                            ' The only difference from the DIASP filter is the type code 'R'.
                            mFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "R" & "')"

                            mCantidadDias = gdtFALTAS.Select(mFALTAS).Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantidadDias > 6 Then mCantidadDias = 6

                            .Item("DIASR").Cap1 = mCantidadDias
                            .Item("DIASR").Total = mCantidadDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as DIASP, but it counts type 'S' rows of gdtFALTAS into DIASS, again storing
    ''' the count in both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mCantidadDias As Integer = 0
                        If .Item("DIASS").Capturado Then
                            .Item("DIASS").Total = .Item("DIASS").Cap1
                            Exit Function
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFALTAS As String
                            Dim mFechaInicio As Date, mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicio = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicio = mTRABAJADOR.FechaUltimoMov
                            ' The only difference from the DIASP filter is the type code 'S'.
                            mFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "S" & "')"

                            mCantidadDias = gdtFALTAS.Select(mFALTAS).Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantidadDias > 6 Then mCantidadDias = 6

                            .Item("DIASS").Cap1 = mCantidadDias
                            .Item("DIASS").Total = mCantidadDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums five absence concepts into DAUS, so it must run after the formulas that fill DIASF,
    ''' DIASO, DIASP, DIASR and DIASS. It does not check Capturado, so in "NO" mode it always
    ''' overwrites DAUS.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicio As Date, mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicio = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicio = mTRABAJADOR.FechaUltimoMov
                            ' Cap1 and Total are summed separately. For example, DIASF 1, DIASP 2
                            ' and the rest 0 give DAUS 3 in both fields.
                            .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'C' rows in gdtAUSENTISMOSc rather than gdtFALTAS. Only Total is set, Cap1 is
    ''' left untouched, and no 6-day cap applies.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mCantidadDias As Integer = 0
                        If .Item("DIASC").Capturado Then
                            .Item("DIASC").Total = .Item("DIASC").Cap1
                            Exit Function
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFALTAS As String
                            Dim mFechaInicio As Date, mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicio = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicio = mTRABAJADOR.FechaUltimoMov
                            ' Same worker, date and type filter columns as the gdtFALTAS lookups,
                            ' applied here to gdtAUSENTISMOSc.
                            mFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "C" & "')"
                            mCantidadDias = gdtAUSENTISMOSc.Select(mFALTAS).Length
                            .Item("DIASC").Total = mCantidadDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'D' rows of gdtAUSENTISMOSc into DDESC's Total, using the same range rules as
    ''' the other absence formulas.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mCantidadDias As Integer = 0
                        If .Item("DDESC").Capturado Then
                            .Item("DDESC").Total = .Item("DDESC").Cap1
                            Exit Function
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFALTAS As String
                            Dim mFechaInicio As Date, mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicio = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicio = mTRABAJADOR.FechaUltimoMov

                            mFALTAS = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "D" & "')"
                            mCantidadDias = gdtAUSENTISMOSc.Select(mFALTAS).Length
                            .Item("DDESC").Total = mCantidadDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type 'X' rows of gdtAUSENTISMOSc into DIASX's Total, only when PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mCantidadDias As Integer = 0
                        If .Item("DIASX").Capturado Then
                            .Item("DIASX").Total = .Item("DIASX").Cap1
                            Exit Function
                        End If
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFAUSENTISMOSc As String
                            Dim mFechaInicio As Date, mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicio = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicio = mTRABAJADOR.FechaUltimoMov
                            mFAUSENTISMOSc = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='" & "X" & "')"
                            mCantidadDias = gdtAUSENTISMOSc.Select(mFAUSENTISMOSc).Length
                            .Item("DIASX").Total = mCantidadDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation rows of type 'V' in gdtVACACIONES into DVAC's Total. Unlike the absence
    ''' formulas, it runs whatever PagoVigencia holds.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim mCantidadDias As Integer = 0
                        If .Item("DVAC").Capturado Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                            Exit Function
                        End If
                        Dim mFVACACIONES As String
                        Dim mFechaInicio As Date, mFechaFinal As Date
                        ' The range is chosen by TipoCorteVacaciones instead of
                        ' TipoCorteAusentismo, so vacations and absences can use different range
                        ' rules.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            mFechaInicio = mPERIODO.FechaCorteInicial
                            mFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            mFechaInicio = mPERIODO.FechaInicial
                            mFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= mFechaInicio And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then mFechaInicio = mTRABAJADOR.FechaUltimoMov
                        ' This table is filtered on CLAVE_TRABAJADOR, FECHA and CLAVE_AUSENTISMO,
                        ' with both date ends inclusive.
                        mFVACACIONES = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='" & "V" & "')"
                        mCantidadDias = gdtVACACIONES.Select(mFVACACIONES).Length
                        .Item("DVAC").Total = mCantidadDias

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) from worked days minus vacation and absence days. It reads
    ''' Totals left by the vacation, absence and SEPD formulas, and the "NO" branch rewrites the
    ''' absence Cap1 values and DAUS.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim DIASVACA As Double = 0
        Dim DIASAUSENTISMOS As Double = 0
        Dim DIASTRABAJADOS As Double = 0
        Try
            mTRABAJADOR1 = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            With mTRABAJADOR1
                With mCONCEPTOS1
                    ' A captured DNOM also fixes DVIG to the same value, so both concepts agree.
                    If .Item("DNOM").Capturado Then
                        .Item("DNOM").Total = .Item("DNOM").Cap1
                        .Item("DVIG").Total = .Item("DNOM").Cap1
                        Exit Function
                    End If
                    ' A captured DVIG copies DVIG's current Total, so the result depends on
                    ' c_DVIG_DiasTrabajados having run first.
                    If .Item("DVIG").Capturado Then
                        .Item("DNOM").Total = .Item("DVIG").Total
                        Exit Function
                    End If
                    ' "SI" mode: DNOM = DiasTrabajados − DVAC + SEPD. DIASVACA and DIASAUSENTISMOS
                    ' are still zero here, so 14 worked days, 2 vacation days and SEPD 2 give 14.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        .Item("DNOM").Total = mTRABAJADOR1.DiasTrabajados - .Item("DVAC").Total
                        DIASTRABAJADOS = .Item("DNOM").Total
                        .Item("DNOM").Total = DIASTRABAJADOS - (DIASVACA + DIASAUSENTISMOS) + .Item("SEPD").Total
                    Else
                        ' "NO" mode starts from worked days plus SEPD and subtracts vacation and
                        ' paid-leave days (DVAC + DIASC). For example, 15 + 0 − (2 + 1) gives 12.
                        DIASTRABAJADOS = mTRABAJADOR1.DiasTrabajados + .Item("SEPD").Total
                        DIASVACA = .Item("DVAC").Total + .Item("DIASC").Total
                        DIASAUSENTISMOS = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DNOM").Total = DIASTRABAJADOS - DIASVACA
                        ' The result is floored at zero before absences are subtracted, so an
                        ' excess of vacation days cannot push the later subtraction further below
                        ' zero.
                        If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
                        '**** AUSENTISMOS
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        ' Each absence concept's Cap1 is made equal to its Total, so the DAUS Cap1
                        ' sum below matches the Total sum.
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total
                        ' Unlike c_DAUS_DiasDeAusentismos, this sum also includes DINCAP, DIASM
                        ' and DIAST, giving eight concepts in all.
                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        ' Absences are subtracted last. Continuing the example, 12 − DAUS 3 gives
                        ' DNOM 9.
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                    End If
                    ' A final floor keeps DNOM at zero or above in both modes.
                    If .Item("DNOM").Total < 0 Then .Item("DNOM").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR1.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the Totals of the perception concepts listed in ConceptosPrevisionSocial into concept
    ''' 49. It then stores in EX49 that sum, limited to a cap derived from days and a daily rate.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim UNIDAD As Integer
        Dim TOPEMENSUAL As Double
        Try
            mCONCEPTOS1 = mCONCEPTOS
            With mCONCEPTOS1
                ' The day units are payroll days plus DPEND, so DNOM must already be computed.
                UNIDAD = .Item("DNOM").Total + .Item("DPEND").Total
                ' The daily rate is UMA_Diario when concept 49's AplicaUma is "SI", and
                ' SalarioMinimoDf otherwise. Decimal.Truncate then drops the fraction, so 15 days
                ' × 100.5 gives 1507.
                TOPEMENSUAL = Decimal.Truncate(CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * UNIDAD)

                Dim Conc As String
                Dim Con As CLS_CONCEPTO
                ' Every concept in the collection is checked, including 49 itself.
                For Each Con In mCONCEPTOS
                    Conc = Con.Clave.Trim & ","
                    ' Spaces are removed from the list, and a key matches only where it appears
                    ' between commas. For example, the list "10,12," with key "12" searches for
                    ' ",12," in ",10,12," and finds it. The concept must also have TipoConcepto
                    ' "P".
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & Conc) > 0 And Con.TipoConcepto.Trim = "P" Then
                        ' Adds onto whatever Total concept 49 already holds rather than resetting
                        ' it first.
                        .Item("49").Total += Con.Total
                    End If
                Next
                ' EX49 receives the accumulated 49 total, limited to the monthly cap.
                .Item("EX49").Total = .Item("49").Total
                If .Item("EX49").Total > TOPEMENSUAL Then .Item("EX49").Total = TOPEMENSUAL

            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC's Total from a captured Cap1 or from the worker's DiasVacaciones. It can replace
    ''' the count stored by c_DVAC_DiasDeVacaciones, depending on which one runs later.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim DIAS_VACA As Integer
        Try
            mTRABAJADOR1 = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            With mCONCEPTOS1
                If .Item("DVAC").Capturado Then
                    ' A captured Cap1 of zero leaves the existing Total unchanged, but the method
                    ' still returns.
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                    Exit Function
                End If
                DIAS_VACA = mTRABAJADOR1.DiasVacaciones
                ' A zero or negative DiasVacaciones leaves DVAC's Total as it was.
                If DIAS_VACA > 0 Then .Item("DVAC").Total = DIAS_VACA
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes effective days (DVIG) as worked days minus vacation-type days (DVAC + DIASC +
    ''' DPXP), floored at zero. For example, 15 − (3 + 0 + 0) gives 12.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mPERIODO1 As CLS_PERIODO
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim DIASVACA As Double = 0
        Dim DIASAUSENTISMOS As Double = 0
        Try
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCONCEPTOS1 = mCONCEPTOS
            With mCONCEPTOS1

                ' A captured DVIG takes Cap1 directly, and no other concept is consulted.
                If .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                    Exit Function
                End If

                DIASVACA = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                ' This absence sum is used only for the "Q" category test below; it is not
                ' subtracted from DVIG.
                DIASAUSENTISMOS = .Item("DIASF").Total _
                                        + .Item("DIASO").Total _
                                        + .Item("DIASP").Total _
                                        + .Item("DIASR").Total _
                                        + .Item("DIASS").Total
                .Item("DVIG").Total = mTRABAJADOR1.DiasTrabajados - DIASVACA
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' In "NO" mode, for a period whose Categoria starts with "Q", absences greater
                    ' than worked days reset DVIG to the full worked days. For example, 16 absence
                    ' days against 15 worked days gives DVIG 15.
                    If Mid(mPERIODO1.Categoria, 1, 1) = "Q" And DIASAUSENTISMOS > mTRABAJADOR1.DiasTrabajados Then
                        .Item("DVIG").Total = mTRABAJADOR1.DiasTrabajados
                    End If
                End If
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR1.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the seventh-day share as one sixth of DNOM (into Cap1) and of DVIG (into Total); a
    ''' 7-day period gets zero. c_DNOM_DiasDeNomina in turn adds SEPD's Total, so each formula uses
    ''' whatever the other last stored.
    ''' </summary>
    Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mPERIODO1 As CLS_PERIODO
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim SeptimoDiaSem As Double
        Try
            mTRABAJADOR1 = mTRABAJADOR
            mPERIODO1 = mPERIODO
            mCONCEPTOS1 = mCONCEPTOS
            With mCONCEPTOS1
                If gPARAMS02.PagoVigencia = "NO" Then SeptimoDiaSem = .Item("DNOM").Total / 6 Else SeptimoDiaSem = .Item("DVIG").Total / 6
                ' For example, DNOM 12 and DVIG 9 give a Cap1 of 2 and a Total of 1.5.
                .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                .Item("SEPD").Total = .Item("DVIG").Total / 6
                ' When the period has exactly 7 days, both fields are forced to zero.
                If mPERIODO1.Dias = 7 Then
                    .Item("SEPD").Cap1 = 0
                    .Item("SEPD").Total = 0
                End If

                ' DAUS's Total is rebuilt here from the eight absence concepts in "NO" mode and
                ' set to 7 in "SI" mode, overwriting any earlier value.
                If gPARAMS02.PagoVigencia = "NO" Then
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                Else
                    .Item("DAUS").Total = 7
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR1.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DAUS's Total from Cap1 when Cap1 is nonzero or Capturado is set, and from the worker's
    ''' DiasAusentismo otherwise. This replaces any DAUS value stored by the other formulas that run
    ''' before it.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Try
            mTRABAJADOR1 = mTRABAJADOR
            mCONCEPTOS1 = mCONCEPTOS
            With mCONCEPTOS1

                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = mTRABAJADOR1.DiasAusentismo
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
