' Computes day-count payroll concepts for one worker and one period, plus a capped social-welfare
' total, and writes every result into the shared concept collection it is given. The functions
' declare no return type and assign no result, so callers get Nothing back and all output goes
' through the collection. Most day methods share one pattern: a captured concept has its Cap1
' copied to Total; otherwise, when gPARAMS02.PagoVigencia is "NO", a date window is picked from
' the period's cut-off or normal dates, its start is moved to the worker's last movement date when
' that date falls inside it, and matching rows in a global DataTable are counted. c_DAUS, c_DNOM
' and c_49 read Totals that other methods wrote, so they must run after those methods on the same
' collection. Exceptions are shown in a message box and not rethrown, so a failing step keeps
' whatever values were written before it.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts this worker's rows in gdtINCAPACIDADES with tipo 'I' and clasificacion 'T' inside the
    ''' window, then caps the count by period category. The window is chosen by
    ''' TipoCorteIncapacidades, not TipoCorteAusentismo as in the gdtFALTAS methods. When DIAST is
    ''' not captured and PagoVigencia is anything but "NO", nothing is written and DIAST keeps its
    ''' earlier values.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0

            ' A captured value wins: Total mirrors the manually entered Cap1, and no rows are
            ' counted.
            If C("DIAST").Capturado Then
                C("DIAST").Total = C("DIAST").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Sql As String
                    Dim FechaInicio As Date
                    Dim FechaFinal As Date

                    ' Only "A" selects the cut-off dates; any other value, including an empty one,
                    ' falls back to the period's own dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaInicio = P.FechaCorteInicial
                        FechaFinal = P.FechaCorteFinal
                    Else
                        FechaInicio = P.FechaInicial
                        FechaFinal = P.FechaFinal
                    End If

                    ' Example: with a window of 01/03 to 15/03 and FechaUltimoMov 10/03, counting
                    ' starts at 10/03, so only rows from 10/03 to 15/03 count. A last movement
                    ' before or after the window leaves the start unchanged.
                    If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                        FechaInicio = T.FechaUltimoMov
                    End If

                    ' Each matching row counts as one day, so two rows with the same date for this
                    ' worker add two days.
                    Sql = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    Dias = gdtINCAPACIDADES.Select(Sql).Length

                    ' A category starting with "S" caps the count at 6. A category starting with
                    ' "Q" caps it at 15, but only when CategoriaFactor is "C" and PagoConfianza is
                    ' set. Example: category "Q", factor "C", 17 rows gives 15; the same rows with
                    ' another factor stay 17.
                    If Mid(P.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                    If Mid(P.Categoria, 1, 1) = "Q" And T.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Dias > 15 Then Dias = 15

                    ' Writing Cap1 as well as Total means the Cap1 sums in c_DAUS and c_DNOM see
                    ' the counted days, not only manually captured ones.
                    C("DIAST").Cap1 = Dias
                    C("DIAST").Total = Dias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern on gdtFALTAS, selecting rows by cve146 and fha194 with tipo 'O' and a
    ''' window chosen by TipoCorteAusentismo. It has a single cap, based on payroll type and not on
    ''' period category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0

            If C("DIASO").Capturado Then
                C("DIASO").Total = C("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Sql As String
                    Dim FechaInicio As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = P.FechaCorteInicial
                        FechaFinal = P.FechaCorteFinal
                    Else
                        FechaInicio = P.FechaInicial
                        FechaFinal = P.FechaFinal
                    End If

                    If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                        FechaInicio = T.FechaUltimoMov
                    End If

                    Sql = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                    Dias = gdtFALTAS.Select(Sql).Length

                    ' Example: ClaveTipoNomina " 1 " trims to "1", so 8 rows become 6; any other
                    ' payroll type keeps 8.
                    If T.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6

                    C("DIASO").Cap1 = Dias
                    C("DIASO").Total = Dias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Identical to c_DIASO except for tipo 'P' and the concept key, so any change to the window or
    ''' the cap has to be repeated in each of these copies.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0

            If C("DIASP").Capturado Then
                C("DIASP").Total = C("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Sql As String
                    Dim FechaInicio As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = P.FechaCorteInicial
                        FechaFinal = P.FechaCorteFinal
                    Else
                        FechaInicio = P.FechaInicial
                        FechaFinal = P.FechaFinal
                    End If

                    If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                        FechaInicio = T.FechaUltimoMov
                    End If

                    Sql = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                    Dias = gdtFALTAS.Select(Sql).Length

                    If T.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6

                    C("DIASP").Cap1 = Dias
                    C("DIASP").Total = Dias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same gdtFALTAS counting and 6-day cap for type "1", filtered on tipo 'R' and stored in
    ''' DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0

            If C("DIASR").Capturado Then
                C("DIASR").Total = C("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Sql As String
                    Dim FechaInicio As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = P.FechaCorteInicial
                        FechaFinal = P.FechaCorteFinal
                    Else
                        FechaInicio = P.FechaInicial
                        FechaFinal = P.FechaFinal
                    End If

                    If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                        FechaInicio = T.FechaUltimoMov
                    End If

                    Sql = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Dias = gdtFALTAS.Select(Sql).Length

                    If T.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6

                    C("DIASR").Cap1 = Dias
                    C("DIASR").Total = Dias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same gdtFALTAS counting and 6-day cap for type "1", filtered on tipo 'S' and stored in
    ''' DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0

            If C("DIASS").Capturado Then
                C("DIASS").Total = C("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Sql As String
                    Dim FechaInicio As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = P.FechaCorteInicial
                        FechaFinal = P.FechaCorteFinal
                    Else
                        FechaInicio = P.FechaInicial
                        FechaFinal = P.FechaFinal
                    End If

                    If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                        FechaInicio = T.FechaUltimoMov
                    End If

                    Sql = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                    Dias = gdtFALTAS.Select(Sql).Length

                    If T.ClaveTipoNomina.Trim = "1" And Dias > 6 Then Dias = 6

                    C("DIASS").Cap1 = Dias
                    C("DIASS").Total = Dias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has no capture check: whenever PagoVigencia is "NO", DAUS is overwritten with the sum of
    ''' DIASF, DIASO, DIASP, DIASR and DIASS, which must already hold this period's values. DIAST,
    ''' DINCAP and DIASM are not part of this sum, unlike the DAUS that c_DNOM computes.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim Sql As String
                Dim FechaInicio As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicio = P.FechaCorteInicial
                    FechaFinal = P.FechaCorteFinal
                Else
                    FechaInicio = P.FechaInicial
                    FechaFinal = P.FechaFinal
                End If

                If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                    FechaInicio = T.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately because the capture-driven methods can
                ' leave them different. Example: DIASF 1, DIASO 2, DIASP 1, DIASR 0 and DIASS 3
                ' give DAUS 7.
                C("DAUS").Cap1 = C("DIASF").Cap1 + C("DIASO").Cap1 + C("DIASP").Cap1 + _
                               C("DIASR").Cap1 + C("DIASS").Cap1

                C("DAUS").Total = C("DIASF").Total + C("DIASO").Total + C("DIASP").Total + _
                               C("DIASR").Total + C("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows with tipo 'C' in the window. Unlike the gdtFALTAS methods it
    ''' applies no cap and writes only Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0

            If C("DIASC").Capturado Then
                C("DIASC").Total = C("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Sql As String
                    Dim FechaInicio As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = P.FechaCorteInicial
                        FechaFinal = P.FechaCorteFinal
                    Else
                        FechaInicio = P.FechaInicial
                        FechaFinal = P.FechaFinal
                    End If

                    If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                        FechaInicio = T.FechaUltimoMov
                    End If

                    Sql = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    Dias = gdtAUSENTISMOSc.Select(Sql).Length

                    ' Cap1 is left as it was, so for uncaptured DIASC the Cap1 and Total can
                    ' differ.
                    C("DIASC").Total = Dias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same gdtAUSENTISMOSc counting as c_DIASC, filtered on tipo 'D', with no cap, writing only
    ''' DDESC Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0

            If C("DDESC").Capturado Then
                C("DDESC").Total = C("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim Sql As String
                    Dim FechaInicio As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = P.FechaCorteInicial
                        FechaFinal = P.FechaCorteFinal
                    Else
                        FechaInicio = P.FechaInicial
                        FechaFinal = P.FechaFinal
                    End If

                    If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                        FechaInicio = T.FechaUltimoMov
                    End If

                    Sql = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    Dias = gdtAUSENTISMOSc.Select(Sql).Length

                    C("DDESC").Total = Dias

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same gdtAUSENTISMOSc counting as c_DIASC, filtered on tipo 'X', with no cap, writing only
    ''' DIASX Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0

            If C("DIASX").Capturado Then
                C("DIASX").Total = C("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim Sql As String
                    Dim FechaInicio As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicio = P.FechaCorteInicial
                        FechaFinal = P.FechaCorteFinal
                    Else
                        FechaInicio = P.FechaInicial
                        FechaFinal = P.FechaFinal
                    End If

                    If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                        FechaInicio = T.FechaUltimoMov
                    End If

                    Sql = "(cve146='" & T.Clave.Trim & "') and (fha194>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    Dias = gdtAUSENTISMOSc.Select(Sql).Length

                    C("DIASX").Total = Dias
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other counters, this one has no PagoVigencia check and counts in both modes. It
    ''' uses TipoCorteVacaciones for the window and counts gdtVACACIONES rows with CLAVE_AUSENTISMO
    ''' 'V'. c_DIAS_DiasVacaciones also writes DVAC Total, so whichever of the two runs later
    ''' decides the value.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim P As CLS_PERIODO = mPERIODO

            Dim Dias As Integer = 0
            If C("DVAC").Capturado Then
                C("DVAC").Total = C("DVAC").Cap1
            Else
                Dim Sql As String
                Dim FechaInicio As Date
                Dim FechaFinal As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicio = P.FechaCorteInicial
                    FechaFinal = P.FechaCorteFinal
                Else
                    FechaInicio = P.FechaInicial
                    FechaFinal = P.FechaFinal
                End If
                If T.FechaUltimoMov >= FechaInicio And T.FechaUltimoMov <= FechaFinal Then
                    FechaInicio = T.FechaUltimoMov
                End If
                Sql = "(CLAVE_TRABAJADOR='" & T.Clave.Trim & "') and (FECHA>='" & Format(FechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                Dias = gdtVACACIONES.Select(Sql).Length

                C("DVAC").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) in this order of precedence: a captured DNOM, which is copied
    ''' into both DNOM and DVIG; a captured DVIG; the PagoVigencia "SI" formula; otherwise the full
    ''' formula from worked days minus vacation, paid leave and absences. Every branch is then
    ''' clamped at zero. Unlike the day counters, this method is not Overridable.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim T As CLS_TRABAJADORc = Nothing
        Dim C As CLS_COLLECTION_CONCEPTOS
        Dim DVAC As Double = 0
        Dim DIASD As Double = 0
        Dim DIASC As Double = 0
        Try
            T = mTRABAJADOR
            C = mCONCEPTOS
            If C("DNOM").Capturado Then
                C("DNOM").Total = C("DNOM").Cap1
                C("DVIG").Total = C("DNOM").Cap1
            ElseIf C("DVIG").Capturado Then
                C("DNOM").Total = C("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' In this branch the locals DVAC and DIASD are still 0, so the next line adds only
                ' SEPD. Example: DiasTrabajados 15, DVAC Total 3 and SEPD 1 give 12, then 13.
                C("DNOM").Total = T.DiasTrabajados - C("DVAC").Total
                DIASC = C("DNOM").Total
                C("DNOM").Total = DIASC - (DVAC + DIASD) + C("SEPD").Total
            Else
                ' The base is worked days plus SEPD, and DVAC here holds vacation plus paid-leave
                ' days. DIASD gathers the same eight absence Totals that DAUS Total is given
                ' below.
                DIASC = T.DiasTrabajados + C("SEPD").Total
                DVAC = C("DVAC").Total + C("DIASC").Total
                DIASD = C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total + C("DIAST").Total + C("DIASO").Total + C("DIASP").Total + C("DIASR").Total + C("DIASS").Total

                C("DNOM").Total = DIASC - DVAC
                ' This clamps before absences are subtracted. Example: a base of 10 with DVAC 12
                ' gives -2, which becomes 0; subtracting a DAUS of 3 then gives -3, which the
                ' final check turns into 0.
                If C("DNOM").Total < 0 Then               'detectar si debe salir cuando es menor a cero
                    C("DNOM").Total = 0
                End If

                ' Setting each absence concept's Cap1 to its Total makes the DAUS Cap1 sum below
                ' equal the DAUS Total sum. A captured concept already has Total equal to Cap1, so
                ' its captured value is unchanged.
                C("DIASF").Cap1 = C("DIASF").Total

                C("DINCAP").Cap1 = C("DINCAP").Total
                C("DIASM").Cap1 = C("DIASM").Total
                C("DIAST").Cap1 = C("DIAST").Total
                C("DIASO").Cap1 = C("DIASO").Total
                C("DIASP").Cap1 = C("DIASP").Total
                C("DIASR").Cap1 = C("DIASR").Total
                C("DIASS").Cap1 = C("DIASS").Total

                ' This DAUS includes DINCAP, DIASM and DIAST, so running c_DNOM after c_DAUS
                ' replaces the narrower five-concept sum.
                C("DAUS").Cap1 = C("DINCAP").Cap1 + C("DIASM").Cap1 +
                               C("DIAST").Cap1 + C("DIASF").Cap1 + C("DIASO").Cap1 + C("DIASP").Cap1 +
                               C("DIASR").Cap1 + C("DIASS").Cap1

                C("DAUS").Total = C("DINCAP").Total + C("DIASM").Total +
                               C("DIAST").Total + C("DIASF").Total + C("DIASO").Total + C("DIASP").Total +
                               C("DIASR").Total + C("DIASS").Total

                C("DAUS").Total = C("DIASF").Total + C("DINCAP").Total + C("DIASM").Total +
                              C("DIAST").Total + C("DIASO").Total + C("DIASP").Total +
                               C("DIASR").Total + C("DIASS").Total

                ' Example: DiasTrabajados 15, SEPD 0, DVAC 2 and DIASC 1 give 12; a DAUS of 4
                ' leaves DNOM at 8.
                C("DNOM").Total = C("DNOM").Total - C("DAUS").Total

            End If

            ' This applies to every branch, including a captured DNOM. A negative Cap1 gives DNOM
            ' 0 while DVIG keeps the negative value.
            If C("DNOM").Total < 0 Then               'detectar si debe salir cuando es menor a cero
                C("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & T.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '******************************************************************************************************
            'PUNTO 16 DEL CONTRATO
            '******************************************************************************************************
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Assigning the Double sum to an Integer rounds half to even, so 14.5 days becomes 14.
            Dim Dias As Integer = C("DNOM").Total + C("DPEND").Total
            ' The daily base is UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf
            ' otherwise. Fix drops the fraction of the product. Example: a base of 100.5 times 15
            ' days is 1507.5, which becomes 1507.
            Dim Monto As Double = Fix(CDec(CDbl(IIf(C("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * Dias))
            ' Every perception ("P") concept whose key appears in ConceptosPrevisionSocial is
            ' added into the 49 Total.
            For Each CPTO As CLS_CONCEPTO In mCONCEPTOS
                Dim Otro As String = CPTO.Clave.Trim & ","
                ' Spaces are removed from the setting and a comma is put before it, and the search
                ' looks for ",key,", so "1" never matches inside "10". A key matches only where a
                ' comma follows it. Example: "10, 12," becomes ",10,12,", so concept 12 is added
                ' and concept 1 is not.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & Otro) And CPTO.TipoConcepto.Trim = "P" Then
                    ' The sum is added onto the Total that 49 already holds, so running this
                    ' method twice in one pass adds the listed Totals again.
                    C("49").Total += CPTO.Total
                End If
            Next
            ' EX49 takes the 49 total after accumulation, capped at the daily-base amount.
            C("EX49").Total = Math.Min(C("49").Total, Monto)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC Total from a manual capture or from the worker's DiasVacaciones. Whichever of this
    ''' method and c_DVAC_DiasDeVacaciones runs later determines the DVAC Total that c_DNOM then
    ''' subtracts.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim T As CLS_TRABAJADORc = mTRABAJADOR
            Dim C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If C("DVAC").Capturado Then
                ' A captured Cap1 of 0 exits without touching Total. In the same way, an
                ' uncaptured worker with zero or negative DiasVacaciones leaves DVAC Total as it
                ' was.
                If C("DVAC").Cap1 = 0 Then Exit Function
                C("DVAC").Total = C("DVAC").Cap1
            Else
                Dim DVac As Integer = T.DiasVacaciones
                If DVac > 0 Then
                    C("DVAC").Total = DVac
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
End Class
