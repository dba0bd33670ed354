' Computes a worker's day-count payroll concepts for one period, plus the exempt and taxed split
' of the social welfare concept "49". Every method reads and writes entries of the shared concept
' collection by code. When an entry is flagged Capturado, its Cap1 value overrides the
' computation. The absence counters count matching rows in gdtFALTAS or gdtAUSENTISMOSc inside a
' date window chosen by gPARAMS02. The aggregating methods (DAUS, DVIG, DNOM and "49") only sum
' Totals that other entries already hold, so their results depend on those entries having been
' filled first in the same collection. Errors are reported in a message box and are not rethrown,
' so the caller keeps running with whatever values were written before the failure.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULOS.MOD_PARAMETRO_FORMULA
Imports LORVAVEX.ESPIRIT.CALCULOS.MOD_CLS_COLECCIONES

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

    'FALTAS INJUSTIFICADAS
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts this worker's rows of type "O" in gdtFALTAS inside the period window and stores
        ' the count in both Cap1 and Total of DIASO. The function declares no return type and
        ' never assigns a result, so callers get Nothing and must read the collection instead.
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim liNumDias As Integer = 0
            Dim lsWhere As String
            ' The tipo column value that separates this concept's rows from the other absence
            ' types held in the same table.
            Dim lsTipo As String = "O"
            Dim ldFECHA_INI, ldFECHA_FIN As Date
            ' Verifica si oCONCEPTOS previamente capturados
            If oCONCEPTOS.Item("DIASO").Capturado Then
                ' A captured value wins: Total is copied from Cap1 and Exit Try skips the whole
                ' count, jumping past End Try.
                oCONCEPTOS.Item("DIASO").Total = oCONCEPTOS.Item("DIASO").Cap1
                Exit Try
            End If

            ' Verifica si permite pago de vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                ' TipoCorteAusentismo "A" selects the period's cut dates; any other value selects
                ' the period's own start and end. When PagoVigencia is not "NO", this block is
                ' skipped entirely and DIASO keeps whatever Cap1 and Total it already had.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ldFECHA_INI = oPERIODO.FechaCorteInicial
                    ldFECHA_FIN = oPERIODO.FechaCorteFinal
                Else
                    ldFECHA_INI = oPERIODO.FechaInicial
                    ldFECHA_FIN = oPERIODO.FechaFinal
                End If
                ' A worker whose last movement falls inside the window is only counted from that
                ' date on. For example, with a window of 01/03 to 07/03 and a last movement on
                ' 04/03, only rows dated 04/03 to 07/03 are counted. A movement date outside the
                ' window leaves the start unchanged.
                If loTRABAJADOR.FechaUltimoMov >= ldFECHA_INI And loTRABAJADOR.FechaUltimoMov <= ldFECHA_FIN Then
                    ldFECHA_INI = loTRABAJADOR.FechaUltimoMov
                End If
                ' The filter matches the trimmed worker key in cve146, an inclusive fha194 range
                ' between both formatted dates, and the concept's tipo.
                lsWhere = "(cve146='" & loTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(ldFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='" & lsTipo & "')"
                ' The day count is the number of matching rows, so two rows with the same date add
                ' two days, and no match gives 0.
                liNumDias = gdtFALTAS.Select(lsWhere).Length
                ' Only pay type "1" is capped, at 6. For example, 8 matching rows become 6, while
                ' for any other pay type 8 stays 8.
                If loTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liNumDias > 6 Then
                    liNumDias = 6
                End If
                ' Cap1 is written as well as Total because c_DAUS_DiasDeAusentismos sums the Cap1
                ' values. The Capturado flag is not set here, so a later call counts again.
                oCONCEPTOS.Item("DIASO").Cap1 = liNumDias
                oCONCEPTOS.Item("DIASO").Total = liNumDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    'FALTAS INJUSTIFICADAS
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same flow as c_DIASO_DiasPermisoSolidario, but it counts gdtFALTAS rows of tipo "P" into
        ' both Cap1 and Total of DIASP, with the same 6-day cap for pay type "1".
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim liNumDias As Integer = 0
            Dim lsWhere As String
            Dim lsTipo As String = "P"
            Dim ldFECHA_INI, ldFECHA_FIN As Date
            ' Verifica si oCONCEPTOS previamente capturados
            If oCONCEPTOS.Item("DIASP").Capturado Then
                ' A captured DIASP skips the count; Total simply mirrors Cap1.
                oCONCEPTOS.Item("DIASP").Total = oCONCEPTOS.Item("DIASP").Cap1
                Exit Try
            End If

            ' Verifica si permite pago de vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ldFECHA_INI = oPERIODO.FechaCorteInicial
                    ldFECHA_FIN = oPERIODO.FechaCorteFinal
                Else
                    ldFECHA_INI = oPERIODO.FechaInicial
                    ldFECHA_FIN = oPERIODO.FechaFinal
                End If
                If loTRABAJADOR.FechaUltimoMov >= ldFECHA_INI And loTRABAJADOR.FechaUltimoMov <= ldFECHA_FIN Then
                    ldFECHA_INI = loTRABAJADOR.FechaUltimoMov
                End If
                lsWhere = "(cve146='" & loTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(ldFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='" & lsTipo & "')"
                liNumDias = gdtFALTAS.Select(lsWhere).Length
                ' Same cap as the other gdtFALTAS counters: pay type "1" never exceeds 6 days
                ' here.
                If loTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liNumDias > 6 Then
                    liNumDias = 6
                End If
                oCONCEPTOS.Item("DIASP").Cap1 = liNumDias
                oCONCEPTOS.Item("DIASP").Total = liNumDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''------------------------------------------------------------------
    'FALTAS INJUSTIFICADAS
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts gdtFALTAS rows of tipo "R" into both Cap1 and Total of DIASR, following the same
        ' window, capture and cap rules as the other absence counters.
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim liNumDias As Integer = 0
            Dim lsWhere As String
            Dim lsTipo As String = "R"
            Dim ldFECHA_INI, ldFECHA_FIN As Date
            ' Verifica si oCONCEPTOS previamente capturados
            If oCONCEPTOS.Item("DIASR").Capturado Then
                oCONCEPTOS.Item("DIASR").Total = oCONCEPTOS.Item("DIASR").Cap1
                Exit Try
            End If

            ' Verifica si permite pago de vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ldFECHA_INI = oPERIODO.FechaCorteInicial
                    ldFECHA_FIN = oPERIODO.FechaCorteFinal
                Else
                    ldFECHA_INI = oPERIODO.FechaInicial
                    ldFECHA_FIN = oPERIODO.FechaFinal
                End If
                ' Narrows the start to the worker's last movement only when that date lies within
                ' the chosen window.
                If loTRABAJADOR.FechaUltimoMov >= ldFECHA_INI And loTRABAJADOR.FechaUltimoMov <= ldFECHA_FIN Then
                    ldFECHA_INI = loTRABAJADOR.FechaUltimoMov
                End If
                lsWhere = "(cve146='" & loTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(ldFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='" & lsTipo & "')"
                liNumDias = gdtFALTAS.Select(lsWhere).Length
                If loTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liNumDias > 6 Then
                    liNumDias = 6
                End If
                'Dias de retardo
                oCONCEPTOS.Item("DIASR").Cap1 = liNumDias
                oCONCEPTOS.Item("DIASR").Total = liNumDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    'FALTAS INJUSTIFICADAS
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts gdtFALTAS rows of tipo "S" into both Cap1 and Total of DIASS, following the same
        ' window, capture and cap rules as the other absence counters.
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim liNumDias As Integer = 0
            Dim lsWhere As String
            Dim lsTipo As String = "S"
            Dim ldFECHA_INI, ldFECHA_FIN As Date
            ' Verifica si oCONCEPTOS previamente capturados
            If oCONCEPTOS.Item("DIASS").Capturado Then
                oCONCEPTOS.Item("DIASS").Total = oCONCEPTOS.Item("DIASS").Cap1
                Exit Try
            End If

            ' Verifica si permite pago de vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ldFECHA_INI = oPERIODO.FechaCorteInicial
                    ldFECHA_FIN = oPERIODO.FechaCorteFinal
                Else
                    ldFECHA_INI = oPERIODO.FechaInicial
                    ldFECHA_FIN = oPERIODO.FechaFinal
                End If
                If loTRABAJADOR.FechaUltimoMov >= ldFECHA_INI And loTRABAJADOR.FechaUltimoMov <= ldFECHA_FIN Then
                    ldFECHA_INI = loTRABAJADOR.FechaUltimoMov
                End If
                lsWhere = "(cve146='" & loTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(ldFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='" & lsTipo & "')"
                liNumDias = gdtFALTAS.Select(lsWhere).Length
                If loTRABAJADOR.ClaveTipoNomina.Trim() = "1" And liNumDias > 6 Then
                    liNumDias = 6
                End If
                ' Both fields are set so that the DAUS sums of Cap1 and of Total agree for this
                ' concept.
                oCONCEPTOS.Item("DIASS").Cap1 = liNumDias
                oCONCEPTOS.Item("DIASS").Total = liNumDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds DAUS as the sum of five absence concepts. It runs only when PagoVigencia is "NO", and
    ''' there is no capture check for DAUS.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim ldFECHA_INI, ldFECHA_FIN As Date
            ' Verifica si permite pago de vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ldFECHA_INI = oPERIODO.FechaCorteInicial
                    ldFECHA_FIN = oPERIODO.FechaCorteFinal
                Else
                    ldFECHA_INI = oPERIODO.FechaInicial
                    ldFECHA_FIN = oPERIODO.FechaFinal
                End If
                If loTRABAJADOR.FechaUltimoMov >= ldFECHA_INI And loTRABAJADOR.FechaUltimoMov <= ldFECHA_FIN Then
                    ldFECHA_INI = loTRABAJADOR.FechaUltimoMov
                End If
                ' The five entries are read as they stand, so counters not yet run in this pass
                ' contribute their old values. DIASF is never computed in this code and is only
                ' read. For example, DIASF 1 plus DIASO 2 with the other three at 0 gives DAUS 3.
                oCONCEPTOS.Item("DAUS").Cap1 = oCONCEPTOS.Item("DIASF").Cap1 + oCONCEPTOS.Item("DIASO").Cap1 + oCONCEPTOS.Item("DIASP").Cap1 + oCONCEPTOS.Item("DIASR").Cap1 + oCONCEPTOS.Item("DIASS").Cap1
                oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo "C" from gdtAUSENTISMOSc, not gdtFALTAS, and writes only Total. Cap1 and
    ''' the 6-day cap are left untouched for DIASC.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim liNumDias As Integer = 0
            Dim lsWhere As String
            Dim lsTipo As String = "C"
            Dim ldFECHA_INI, ldFECHA_FIN As Date
            ' Verifica si oCONCEPTOS previamente capturados
            If oCONCEPTOS.Item("DIASC").Capturado Then
                oCONCEPTOS.Item("DIASC").Total = oCONCEPTOS.Item("DIASC").Cap1
                Exit Try
            End If

            ' Verifica si permite pago de vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ldFECHA_INI = oPERIODO.FechaCorteInicial
                    ldFECHA_FIN = oPERIODO.FechaCorteFinal
                Else
                    ldFECHA_INI = oPERIODO.FechaInicial
                    ldFECHA_FIN = oPERIODO.FechaFinal
                End If
                If loTRABAJADOR.FechaUltimoMov >= ldFECHA_INI And loTRABAJADOR.FechaUltimoMov <= ldFECHA_FIN Then
                    ldFECHA_INI = loTRABAJADOR.FechaUltimoMov
                End If
                lsWhere = "(cve146='" & loTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(ldFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='" & lsTipo & "')"
                liNumDias = gdtAUSENTISMOSc.Select(lsWhere).Length
                ' The count, possibly 0, replaces any earlier Total. This value is subtracted as
                ' non-worked time in both DVIG and DNOM.
                oCONCEPTOS.Item("DIASC").Total = liNumDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo "D" into DDESC Total, using the same window and capture
    ''' rule. DVIG subtracts it as non-worked time, but DNOM does not.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim liNumDias As Integer = 0
            Dim lsWhere As String
            Dim lsTipo As String = "D"
            Dim ldFECHA_INI, ldFECHA_FIN As Date
            ' Verifica si oCONCEPTOS previamente capturados
            If oCONCEPTOS.Item("DDESC").Capturado Then
                oCONCEPTOS.Item("DDESC").Total = oCONCEPTOS.Item("DDESC").Cap1
                Exit Try
            End If

            ' Verifica si permite pago de vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ldFECHA_INI = oPERIODO.FechaCorteInicial
                    ldFECHA_FIN = oPERIODO.FechaCorteFinal
                Else
                    ldFECHA_INI = oPERIODO.FechaInicial
                    ldFECHA_FIN = oPERIODO.FechaFinal
                End If
                If loTRABAJADOR.FechaUltimoMov >= ldFECHA_INI And loTRABAJADOR.FechaUltimoMov <= ldFECHA_FIN Then
                    ldFECHA_INI = loTRABAJADOR.FechaUltimoMov
                End If
                lsWhere = "(cve146='" & loTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(ldFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='" & lsTipo & "')"
                ' Row count only, with no per-pay-type cap, unlike the gdtFALTAS counters.
                liNumDias = gdtAUSENTISMOSc.Select(lsWhere).Length
                oCONCEPTOS.Item("DDESC").Total = liNumDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo "X" into DIASX Total, using the same window and capture
    ''' rule as the other counters.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim liNumDias As Integer = 0
            Dim lsWhere As String
            Dim lsTipo As String = "X"
            Dim ldFECHA_INI, ldFECHA_FIN As Date
            ' Verifica si oCONCEPTOS previamente capturados
            If oCONCEPTOS.Item("DIASX").Capturado Then
                oCONCEPTOS.Item("DIASX").Total = oCONCEPTOS.Item("DIASX").Cap1
                Exit Try
            End If

            ' Verifica si permite pago de vigencia
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ldFECHA_INI = oPERIODO.FechaCorteInicial
                    ldFECHA_FIN = oPERIODO.FechaCorteFinal
                Else
                    ldFECHA_INI = oPERIODO.FechaInicial
                    ldFECHA_FIN = oPERIODO.FechaFinal
                End If
                If loTRABAJADOR.FechaUltimoMov >= ldFECHA_INI And loTRABAJADOR.FechaUltimoMov <= ldFECHA_FIN Then
                    ldFECHA_INI = loTRABAJADOR.FechaUltimoMov
                End If
                lsWhere = "(cve146='" & loTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(ldFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='" & lsTipo & "')"
                liNumDias = gdtAUSENTISMOSc.Select(lsWhere).Length
                ' Total only; nothing else in this code reads DIASX.
                oCONCEPTOS.Item("DIASX").Total = liNumDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows of tipo "V" in gdtAUSENTISMOSc into DVAC Total. It has no Capturado
    ''' check and no PagoVigencia condition, so it always overwrites DVAC, including with 0.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim liNumDias As Integer = 0
            Dim lsWhere As String
            Dim lsTipo As String = "V"
            Dim ldFECHA_INI, ldFECHA_FIN As Date

            ' INICIA FECHAS
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                ' Vacations use their own setting, TipoCorteVacaciones, where "A" again means cut
                ' dates; the other counters use TipoCorteAusentismo.
                ldFECHA_INI = oPERIODO.FechaCorteInicial
                ldFECHA_FIN = oPERIODO.FechaCorteFinal
            Else
                ldFECHA_INI = oPERIODO.FechaInicial
                ldFECHA_FIN = oPERIODO.FechaFinal
            End If
            If loTRABAJADOR.FechaUltimoMov >= ldFECHA_INI And loTRABAJADOR.FechaUltimoMov <= ldFECHA_FIN Then
                ldFECHA_INI = loTRABAJADOR.FechaUltimoMov
            End If
            lsWhere = "(cve146='" & loTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(ldFECHA_INI, "dd/MM/yyyy") & "' and fha194<='" & Format(ldFECHA_FIN, "dd/MM/yyyy") & "') and (tipo ='" & lsTipo & "')"
            liNumDias = gdtAUSENTISMOSc.Select(lsWhere).Length
            ' Whichever of this method and c_DIAS_DiasVacaciones runs last decides DVAC Total,
            ' which DNOM and DVIG then subtract.
            oCONCEPTOS.Item("DVAC").Total = liNumDias
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DNOM, the days to pay, from the worker's worked days, DVAC, DIASC and SEPD. It also
    ''' refreshes the Cap1 values of the absence concepts, DAUS and, when PagoVigencia is "NO",
    ''' DVIG. It is not Overridable, unlike the counters.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' These are declared outside Try so the Catch block can use loTRABAJADOR in its message.
        Dim loTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim NoLaborado As Double = 0
        Dim AusentismoNoJustificados As Double = 0
        Dim DiasTrabajados As Double = 0
        Try
            loTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            ' Verifica si oCONCEPTOS previamente capturados
            If oCONCEPTOS.Item("DNOM").Capturado Then
                ' A captured DNOM is copied to both DNOM and DVIG Totals, and nothing else is
                ' recomputed.
                oCONCEPTOS.Item("DNOM").Total = oCONCEPTOS.Item("DNOM").Cap1
                oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DNOM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' With PagoVigencia "SI", NoLaborado and AusentismoNoJustificados are still 0,
                    ' so the result is worked days minus DVAC plus SEPD. For example, 15 - 2 + 1 =
                    ' 14.
                    oCONCEPTOS.Item("DNOM").Total = loTRABAJADOR.DiasTrabajados - oCONCEPTOS.Item("DVAC").Total
                    DiasTrabajados = oCONCEPTOS.Item("DNOM").Total
                    oCONCEPTOS.Item("DNOM").Total = DiasTrabajados - (NoLaborado + AusentismoNoJustificados) + oCONCEPTOS.Item("SEPD").Total
                Else 'NO PAGO EN VIGENCIA
                    ' Any PagoVigencia other than "SI" lands here. Pay type "1" with DVIG above 6
                    ' outside the year-end period starts from 6 plus SEPD. DVIG is read as it
                    ' currently stands, so its value comes from whatever last set it.
                    If loTRABAJADOR.ClaveTipoNomina.Trim() = "1" And oCONCEPTOS.Item("DVIG").Total > 6 And (Not oPERIODO.IsAnioFin) Then
                        DiasTrabajados = 6 + oCONCEPTOS.Item("SEPD").Total
                    Else
                        DiasTrabajados = loTRABAJADOR.DiasTrabajados + oCONCEPTOS.Item("SEPD").Total
                    End If

                    'No Laborado
                    NoLaborado = oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DIASC").Total
                    AusentismoNoJustificados = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
                    ' For example, base 7 (6 + 1 SEPD) minus DVAC 1 and DIASC 0 gives 6. Only the
                    ' vacation and paid-leave days are subtracted at this step.
                    oCONCEPTOS.Item("DNOM").Total = DiasTrabajados - NoLaborado
                    ' The 6-day cap for pay type "1" is applied again after the subtraction, and
                    ' it is skipped when the period is year-end.
                    If loTRABAJADOR.ClaveTipoNomina.Trim() = "1" And oCONCEPTOS.Item("DNOM").Total > 6 And (Not oPERIODO.IsAnioFin) Then
                        oCONCEPTOS.Item("DNOM").Total = 6
                    End If
                    If oCONCEPTOS.Item("DNOM").Total < 0 Then oCONCEPTOS.Item("DNOM").Total = 0

                    ' Each absence concept's Cap1 is aligned with its Total, so later readers of
                    ' Cap1 see the same numbers as readers of Total.
                    oCONCEPTOS.Item("DIASF").Cap1 = oCONCEPTOS.Item("DIASF").Total
                    oCONCEPTOS.Item("DINCAP").Cap1 = oCONCEPTOS.Item("DINCAP").Total
                    oCONCEPTOS.Item("DIASM").Cap1 = oCONCEPTOS.Item("DIASM").Total
                    oCONCEPTOS.Item("DIAST").Cap1 = oCONCEPTOS.Item("DIAST").Total
                    oCONCEPTOS.Item("DIASO").Cap1 = oCONCEPTOS.Item("DIASO").Total
                    oCONCEPTOS.Item("DIASP").Cap1 = oCONCEPTOS.Item("DIASP").Total
                    oCONCEPTOS.Item("DIASR").Cap1 = oCONCEPTOS.Item("DIASR").Total
                    oCONCEPTOS.Item("DIASS").Cap1 = oCONCEPTOS.Item("DIASS").Total

                    ' DAUS Cap1 keeps the five-concept sum used by c_DAUS_DiasDeAusentismos.
                    oCONCEPTOS.Item("DAUS").Cap1 = oCONCEPTOS.Item("DIASF").Cap1 + oCONCEPTOS.Item("DIASO").Cap1 + oCONCEPTOS.Item("DIASP").Cap1 + oCONCEPTOS.Item("DIASR").Cap1 + oCONCEPTOS.Item("DIASS").Cap1
                    oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
                    ' Inside this branch PagoVigencia is not "SI", and DVIG takes DNOM's value
                    ' only when the setting is exactly "NO".
                    If gPARAMS02.PagoVigencia = "NO" Then
                        oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DNOM").Total
                    End If
                    ' This replaces the Total set two steps above with an eight-concept sum that
                    ' also includes DINCAP, DIASM and DIAST. So DAUS Total can exceed DAUS Cap1.
                    ' For example, DINCAP 2 with the others at 0 gives Total 2 but Cap1 0.
                    oCONCEPTOS.Item("DAUS").Total = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
                End If
                ' The clamp covers the "SI" branch too, so DNOM is never left negative after a
                ' non-captured run.
                If oCONCEPTOS.Item("DNOM").Total < 0 Then oCONCEPTOS.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & loTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ' PREVISIÓN SOCIAL
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' liDias is DNOM plus DPEND passed through CInt, which rounds to the nearest integer with
        ' ties to even, so 6.5 becomes 6. The cap is the value from GetSalarioMinimo_ times
        ' liDias, truncated with Decimal.Truncate. For example, 100.5 × 7 = 703.5 becomes 703.
        Try
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim loPERIODO As CLS_PERIODO = mPERIODO
            Dim orint As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ldExento As Double
            Dim lsClave As Object
            Dim oConcepto As CLS_CONCEPTO
            Dim liSalarioMinimoGeneral As Double
            Dim liDias As Integer

            'Numero de dias a pagar
            liDias = CInt(orint.Item("DNOM").Total + orint.Item("DPEND").Total)
            'Salario mínimo
            liSalarioMinimoGeneral = CDbl(GetSalarioMinimo_(loTRABAJADOR, loPERIODO)) * liDias
            'Vuela a Truncar la varible para evitar redondeo de Excel
            liSalarioMinimoGeneral = Decimal.Truncate(liSalarioMinimoGeneral)
            'Suma el total capturado de los conceptos exentos
            For Each lsClave In gPARAMS02.ConceptosPrevisionSocial
                ' Each key listed in ConceptosPrevisionSocial adds its Total onto concept "49".
                ' The sum builds on whatever "49" already holds, so calling this twice on the same
                ' collection adds the amounts twice.
                oConcepto = orint.Item("49")
                oConcepto.Total += orint.Item(lsClave).Total
            Next
            ' The exempt part is the lesser of the "49" Total and the cap. With a cap of 703, a
            ' Total of 500 is fully exempt, while a Total of 900 gives 703 exempt and 197 taxed.
            ldExento = IIf(orint.Item("49").Total <= liSalarioMinimoGeneral, orint.Item("49").Total, liSalarioMinimoGeneral)
            orint.Item("EX49").Total = ldExento
            ' EXEN and PGR1 are accumulated rather than assigned, so they collect exempt and taxed
            ' amounts from several concepts. In the example above, PGR1 grows by 197.
            orint.Item("EXEN").Total += orint.Item("EX49").Total
            orint.Item("PGR1").Total += orint.Item("49").Total - orint.Item("EX49").Total
            orint.Item("49").Exento = ldExento
            ' Exento and Gravado on "49" always add back up to its Total.
            orint.Item("49").Gravado = orint.Item("49").Total - orint.Item("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    'AUSENTISMO
    'INCLUYE DIAS DE VACACIONES
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Sets DVAC Total from a captured Cap1 or from the worker's DiasVacaciones, and leaves
        ' Total untouched when neither gives a value. mANUALES, mSALDOS and mTIEMPoEXTRA are
        ' accepted but not read here.
        Try
            Dim liDiasVacaciones As Integer
            Dim loTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' DIAS VACACIONES
            If oCONCEPTOS.Item("DVAC").Capturado Then
                ' A captured Cap1 of 0 does not clear the Total; only a nonzero captured value
                ' replaces it.
                If oCONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    oCONCEPTOS.Item("DVAC").Total = oCONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                liDiasVacaciones = loTRABAJADOR.DiasVacaciones
                ' Zero or negative vacation days on the worker leave DVAC Total as it was.
                If liDiasVacaciones > 0 Then
                    oCONCEPTOS.Item("DVAC").Total = liDiasVacaciones
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes DVIG, the worked days: worked days minus non-worked concepts, capped for pay type
    ''' "1", then reduced or zeroed by unjustified absences when PagoVigencia is "NO". DNOM later
    ''' reads this value for its own cap.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim loTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim NoLaborado As Double = 0
        Dim AusentismoNoJustificados As Double = 0
        Try
            loTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            ' Verifica si oCONCEPTOS previamente capturados
            If oCONCEPTOS.Item("DVIG").Capturado Then
                ' A captured DVIG takes its Cap1, and the whole computation below is skipped.
                oCONCEPTOS.Item("DVIG").Total = oCONCEPTOS.Item("DVIG").Cap1

            Else
                'No Laborado
                NoLaborado = oCONCEPTOS.Item("DVAC").Total + oCONCEPTOS.Item("DIASC").Total + oCONCEPTOS.Item("DDESC").Total + oCONCEPTOS.Item("DPXP").Total
                'Ausentismo
                AusentismoNoJustificados = oCONCEPTOS.Item("DIASF").Total + oCONCEPTOS.Item("DINCAP").Total + oCONCEPTOS.Item("DIASM").Total + oCONCEPTOS.Item("DIAST").Total + oCONCEPTOS.Item("DIASO").Total + oCONCEPTOS.Item("DIASP").Total + oCONCEPTOS.Item("DIASR").Total + oCONCEPTOS.Item("DIASS").Total
                ' Non-worked time here covers DVAC, DIASC, DDESC and DPXP. For example, 7 worked
                ' days with DVAC 1 and the others at 0 gives 6.
                oCONCEPTOS.Item("DVIG").Total = loTRABAJADOR.DiasTrabajados - NoLaborado
                ' Pay type "1" outside the year-end period never goes above 6 at this point.
                If loTRABAJADOR.ClaveTipoNomina.Trim() = "1" And oCONCEPTOS.Item("DVIG").Total > 6 And (Not oPERIODO.IsAnioFin) Then
                    oCONCEPTOS.Item("DVIG").Total = 6
                End If
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With PagoVigencia "NO", pay type "1" loses all days once absences reach 6,
                    ' except in a year-end period. Pay type "2" loses all days at 15 or more, with
                    ' no year-end exception. Otherwise the absences are subtracted: 6 minus 2
                    ' absence days leaves 4. With any other PagoVigencia value, absences do not
                    ' reduce DVIG.
                    If loTRABAJADOR.ClaveTipoNomina.Trim() = "1" And AusentismoNoJustificados >= 6 And (Not oPERIODO.IsAnioFin) Then
                        oCONCEPTOS.Item("DVIG").Total = 0
                    ElseIf loTRABAJADOR.ClaveTipoNomina.Trim() = "2" And AusentismoNoJustificados >= 15 Then
                        oCONCEPTOS.Item("DVIG").Total = 0 'Nomina Quincenal
                    Else
                        oCONCEPTOS.Item("DVIG").Total -= AusentismoNoJustificados
                    End If
                End If

                ' Subtracting absences can go below zero, for example 3 - 5 for a pay type that is
                ' never zeroed, so the result is clamped at 0.
                If oCONCEPTOS.Item("DVIG").Total < 0 Then oCONCEPTOS.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & loTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
