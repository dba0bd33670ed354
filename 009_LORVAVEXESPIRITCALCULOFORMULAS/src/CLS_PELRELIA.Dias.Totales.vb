' Computes one worker's day counts for a pay period and writes them onto the concepts in the
' collection passed in. Each day-count method either copies a concept's captured Cap1 into its
' Total, or counts matching rows in a shared global DataTable (incapacities, absences, ausentismos
' or vacations) inside a date window. The window uses the period's cut-off dates or its normal
' dates, chosen by a global parameter, and starts at the worker's last movement date when that
' date falls inside it. c_DAUS and c_DNOM add up the Totals those methods leave, so they must run
' afterwards, and c_49 reads DNOM's Total to cap the exempt part of concept 49. Any exception is
' only shown in a message box, so the concepts keep whatever was written before the failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS
Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO

#Region "DIASF"

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'OBTIENE LOS DIAS POR INCAPACIDAD RT
        Try
            Dim mDIAS As Integer = 0
            With mCONCEPTOS
                ' A captured value takes priority: Total is copied from Cap1 and no table lookup
                ' is made.
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1 'de la captura
                Else
                    ' For any PagoVigencia other than "NO", neither Cap1 nor Total is written
                    ' here, so both keep their earlier values.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sWhereAusent As String
                        Dim dFECHAINICIAL As Date
                        Dim dFECHAFINAL As Date

                        ' This method takes its cut-off choice from TipoCorteIncapacidades, while
                        ' the other absence methods below use TipoCorteAusentismo. With "A" the
                        ' window is the period's cut-off range, otherwise its normal range.
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            dFECHAINICIAL = mPERIODO.FechaCorteInicial
                            dFECHAFINAL = mPERIODO.FechaCorteFinal
                        Else
                            dFECHAINICIAL = mPERIODO.FechaInicial
                            dFECHAFINAL = mPERIODO.FechaFinal
                        End If

                        ' A worker whose last movement falls inside the window is counted only
                        ' from that date. For example, with a window of 1 to 15 and a last
                        ' movement on the 10th, only rows from the 10th to the 15th count. A
                        ' movement date outside the window leaves the window unchanged.
                        If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                            dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter matches the trimmed worker key and both window bounds
                        ' inclusive, with dates formatted dd/MM/yyyy. Each matching row counts as
                        ' one day, so the result is a row count, not the sum of any column.
                        sWhereAusent = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & _
                          Format(dFECHAINICIAL, "dd/MM/yyyy") & "' and FECHA<='" & _
                          Format(dFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                        mDIAS = gdtINCAPACIDADES.Select(sWhereAusent).Length

                        ' Categories starting with "S" are capped at 6 days. For example, 8
                        ' matching rows give 6.
                        If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then
                            mDIAS = 6
                        End If

                        ' Categories starting with "Q" are capped at 15 only when PagoConfianza is
                        ' True. So 17 rows give 15, and with PagoConfianza False they stay 17.
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" And gPARAMS02.PagoConfianza = True And mDIAS > 15 Then
                            mDIAS = 15
                        End If
                        ' Cap1 and Total both get the computed count, so the later sums in c_DAUS
                        ' and c_DNOM see the same value through either field.
                        .Item("DIAST").Cap1 = mDIAS
                        .Item("DIAST").Total = mDIAS
                    End If
                End If
            End With

        Catch ex As Exception
            ' The error is shown but not rethrown, so the calculation of the remaining concepts
            ' goes on.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as DIAST, but it counts rows of type O in the faltas table, whose key and date
    ''' columns are cve146 and fha194. The cap depends on the worker's payroll type instead of the
    ''' period category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'OBTIENE LOS DIAS POR PERMISO SOLIDARIO
        Try
            Dim mDIAS As Integer = 0
            With mCONCEPTOS
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1 'de la captura
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sWhereAusent As String
                        Dim dFECHAINICIAL As Date
                        Dim dFECHAFINAL As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFECHAINICIAL = mPERIODO.FechaCorteInicial
                            dFECHAFINAL = mPERIODO.FechaCorteFinal
                        Else
                            dFECHAINICIAL = mPERIODO.FechaInicial
                            dFECHAFINAL = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                            dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                        End If

                        sWhereAusent = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                          Format(dFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & _
                          Format(dFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='O')"
                        ' One matching row counts as one day.
                        mDIAS = gdtFALTAS.Select(sWhereAusent).Length

                        ' Only workers whose trimmed ClaveTipoNomina is "1" are capped at 6 (7
                        ' rows give 6). Other payroll types keep the full count.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                            mDIAS = 6
                        End If

                        .Item("DIASO").Cap1 = mDIAS
                        .Item("DIASO").Total = mDIAS
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow and cap as DIASO, but it counts faltas rows of type P.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'OBTIENE LOS DIAS POR PERMISO SIN SUELDO
        Try
            Dim mDIAS As Integer = 0
            With mCONCEPTOS
                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1 'de la captura
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sWhereAusent As String
                        Dim dFECHAINICIAL As Date
                        Dim dFECHAFINAL As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFECHAINICIAL = mPERIODO.FechaCorteInicial
                            dFECHAFINAL = mPERIODO.FechaCorteFinal
                        Else
                            dFECHAINICIAL = mPERIODO.FechaInicial
                            dFECHAFINAL = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                            dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                        End If

                        sWhereAusent = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                          Format(dFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & _
                          Format(dFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='P')"
                        ' The row count becomes the day count. DIASP is then capped at 6 for
                        ' payroll type "1".
                        mDIAS = gdtFALTAS.Select(sWhereAusent).Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                            mDIAS = 6
                        End If

                        .Item("DIASP").Cap1 = mDIAS
                        .Item("DIASP").Total = mDIAS
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow and cap as DIASO, but it counts faltas rows of type R.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'OBTIENE LOS DIAS POR RETARDOS
        Try
            Dim mDIAS As Integer = 0
            With mCONCEPTOS
                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1 'de la captura
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sWhereAusent As String
                        Dim dFECHAINICIAL As Date
                        Dim dFECHAFINAL As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFECHAINICIAL = mPERIODO.FechaCorteInicial
                            dFECHAFINAL = mPERIODO.FechaCorteFinal
                        Else
                            dFECHAINICIAL = mPERIODO.FechaInicial
                            dFECHAFINAL = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                            dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                        End If

                        sWhereAusent = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                          Format(dFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & _
                          Format(dFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='R')"
                        ' Each type R row inside the window adds one to DIASR.
                        mDIAS = gdtFALTAS.Select(sWhereAusent).Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                            mDIAS = 6
                        End If

                        .Item("DIASR").Cap1 = mDIAS
                        .Item("DIASR").Total = mDIAS
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow and cap as DIASO, but it counts faltas rows of type S.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'OBTIENE LOS DIAS POR SUSPENSION
        Try
            Dim mDIAS As Integer = 0
            With mCONCEPTOS
                If .Item("DIASS").Capturado Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1 'de la captura
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sWhereAusent As String
                        Dim dFECHAINICIAL As Date
                        Dim dFECHAFINAL As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFECHAINICIAL = mPERIODO.FechaCorteInicial
                            dFECHAFINAL = mPERIODO.FechaCorteFinal
                        Else
                            dFECHAINICIAL = mPERIODO.FechaInicial
                            dFECHAFINAL = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                            dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                        End If
                        sWhereAusent = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                          Format(dFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & _
                          Format(dFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='S')"
                        ' Each type S row inside the window adds one to DIASS.
                        mDIAS = gdtFALTAS.Select(sWhereAusent).Length

                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then
                            mDIAS = 6
                        End If

                        .Item("DIASS").Cap1 = mDIAS
                        .Item("DIASS").Total = mDIAS
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, only when PagoVigencia is "NO".
    ''' Those five concepts must already hold their values. DIAST, DINCAP and DIASM are not part of
    ''' this sum.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''OBTIENE LOS DIAS DE AUSENTISMOS
        Try
            With mCONCEPTOS
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim dFECHAINICIAL As Date
                    Dim dFECHAFINAL As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        dFECHAINICIAL = mPERIODO.FechaCorteInicial
                        dFECHAFINAL = mPERIODO.FechaCorteFinal
                    Else
                        dFECHAINICIAL = mPERIODO.FechaInicial
                        dFECHAFINAL = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                        dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Cap1 and Total are summed separately field by field. For example, 1+0+2+0+1
                    ' gives a DAUS of 4.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

#End Region '--- DIASF - Falta

#Region "DIASC - Ausentismos"

    ''' <summary>
    ''' Counts type C rows in the ausentismos table for DIASC. Unlike the absence methods it applies
    ''' no cap and writes only Total, so Cap1 keeps its previous value.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'OBTIENE LOS DIAS POR PERMISO CON SUELDO
        Try
            Dim mDIAS As Integer = 0
            With mCONCEPTOS
                If .Item("DIASC").Capturado Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1 'de la captura
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sWhereAusent As String
                        Dim dFECHAINICIAL As Date
                        Dim dFECHAFINAL As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFECHAINICIAL = mPERIODO.FechaCorteInicial
                            dFECHAFINAL = mPERIODO.FechaCorteFinal
                        Else
                            dFECHAINICIAL = mPERIODO.FechaInicial
                            dFECHAFINAL = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                            dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                        End If

                        sWhereAusent = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                          Format(dFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & _
                          Format(dFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='C')"
                        ' The row count is used with no limit applied.
                        mDIAS = gdtAUSENTISMOSc.Select(sWhereAusent).Length
                        .Item("DIASC").Total = mDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type D rows in the ausentismos table into DDESC's Total. It follows the same capture
    ''' and PagoVigencia rules as DIASC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''OBTIENE LOS DIAS DE DESCANSO
        Try
            Dim mDIAS As Integer = 0

            With mCONCEPTOS

                If .Item("DDESC").Capturado Then
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sWhereAusent As String
                        Dim dFECHAINICIAL As Date
                        Dim dFECHAFINAL As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFECHAINICIAL = mPERIODO.FechaCorteInicial
                            dFECHAFINAL = mPERIODO.FechaCorteFinal
                        Else
                            dFECHAINICIAL = mPERIODO.FechaInicial
                            dFECHAFINAL = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                            dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                        End If

                        sWhereAusent = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                          Format(dFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & _
                          Format(dFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='D')"
                        ' Only Total is written; DDESC's Cap1 is left as it was.
                        mDIAS = gdtAUSENTISMOSc.Select(sWhereAusent).Length
                        .Item("DDESC").Total = mDIAS
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type X rows in the ausentismos table into DIASX's Total. It follows the same capture
    ''' and PagoVigencia rules as DIASC.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''OBTIENE LOS DIAS DE VACAC.
        Try
            Dim mDIAS As Integer = 0

            With mCONCEPTOS

                If .Item("DIASX").Capturado Then
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim sWhereAusent As String
                        Dim dFECHAINICIAL As Date
                        Dim dFECHAFINAL As Date

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            dFECHAINICIAL = mPERIODO.FechaCorteInicial
                            dFECHAFINAL = mPERIODO.FechaCorteFinal
                        Else
                            dFECHAINICIAL = mPERIODO.FechaInicial
                            dFECHAFINAL = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                            dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                        End If

                        sWhereAusent = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & _
                         Format(dFECHAINICIAL, "dd/MM/yyyy") & "' and fha194<='" & _
                         Format(dFECHAFINAL, "dd/MM/yyyy") & "') and (tipo ='X')"
                        ' Only Total is written; DIASX's Cap1 is left as it was.
                        mDIAS = gdtAUSENTISMOSc.Select(sWhereAusent).Length
                        .Item("DIASX").Total = mDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DVAC's Total from the vacations table. Unlike the methods above, it is not gated on
    ''' PagoVigencia, so it runs in both payment modes. Its window choice comes from
    ''' TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ''OBTIENE LOS DIAS DE VACACIONES
        Try
            Dim mDIAS As Integer = 0

            With mCONCEPTOS
                If .Item("DVAC").Capturado Then
                    .Item("DVAC").Total = .Item("DVAC").Cap1
                Else
                    Dim sWhere As String
                    Dim dFECHAINICIAL As Date
                    Dim dFECHAFINAL As Date

                    If gPARAMS02.TipoCorteVacaciones = "A" Then
                        dFECHAINICIAL = mPERIODO.FechaCorteInicial
                        dFECHAFINAL = mPERIODO.FechaCorteFinal
                    Else
                        dFECHAINICIAL = mPERIODO.FechaInicial
                        dFECHAFINAL = mPERIODO.FechaFinal
                    End If

                    If mTRABAJADOR.FechaUltimoMov >= dFECHAINICIAL And mTRABAJADOR.FechaUltimoMov <= dFECHAFINAL Then
                        dFECHAINICIAL = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' The vacations table uses the columns CLAVE_TRABAJADOR, FECHA and
                    ' CLAVE_AUSENTISMO, and only code V rows count.
                    sWhere = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & _
                      "') and (FECHA>='" & _
                      Format(dFECHAINICIAL, "dd/MM/yyyy") & _
                      "' and FECHA<='" & Format(dFECHAFINAL, "dd/MM/yyyy") & _
                      "') and (CLAVE_AUSENTISMO ='V')"
                    ' Each vacation row inside the window is one day. c_DIAS_DiasVacaciones also
                    ' writes DVAC's Total, so whichever of the two runs later decides the value.
                    mDIAS = gdtVACACIONES.Select(sWhere).Length
                    .Item("DVAC").Total = mDIAS
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

#End Region


    ''' <summary>
    ''' Works out payroll days in DNOM. A captured DNOM wins first, then a captured DVIG, and only
    ''' then a calculation by PagoVigencia. It reads the Totals left by the day-count methods and by
    ''' other concepts such as DINCAP, DIASM and SEPD, so it must run after them. The result is
    ''' never left below 0.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim dTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim dCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim dDIASVACACIONES As Double = 0
        Dim dDIASCONSUELDO As Double = 0
        Dim dDIASAUSENT As Double = 0
        Dim dDIASNOMINA As Double = 0
        Try
            dTRABAJADOR = mTRABAJADOR
            dCONCEPTOS = mCONCEPTOS

            If dCONCEPTOS.Item("DNOM").Capturado Then
                dCONCEPTOS.Item("DNOM").Total = dCONCEPTOS.Item("DNOM").Cap1
                ' DVIG is set to the same captured value so both concepts agree.
                dCONCEPTOS.Item("DVIG").Total = dCONCEPTOS.Item("DNOM").Cap1
            Else
                If dCONCEPTOS.Item("DVIG").Capturado Then
                    ' When only DVIG is captured, its Total, not its Cap1, becomes DNOM.
                    dCONCEPTOS.Item("DNOM").Total = dCONCEPTOS.Item("DVIG").Total
                Else
                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' In the "SI" mode the result is worked days minus vacation days plus
                        ' SEPD. For example, DiasTrabajados 15, DVAC 3 and SEPD 1 give 13.
                        dCONCEPTOS.Item("DNOM").Total = dTRABAJADOR.DiasTrabajados - dCONCEPTOS.Item("DVAC").Total
                        dDIASNOMINA = dCONCEPTOS.Item("DNOM").Total
                        dCONCEPTOS.Item("DNOM").Total = dDIASNOMINA - (dDIASVACACIONES + dDIASAUSENT) + dCONCEPTOS.Item("SEPD").Total
                    Else
                        ' In the "NO" mode the base is worked days plus SEPD.
                        dDIASNOMINA = dTRABAJADOR.DiasTrabajados + dCONCEPTOS.Item("SEPD").Total
                        ' Paid-permission days (DIASC) are grouped with vacations and taken off
                        ' before absences.
                        dDIASVACACIONES = dCONCEPTOS.Item("DVAC").Total + dCONCEPTOS.Item("DIASC").Total
                        dDIASAUSENT = dCONCEPTOS.Item("DIASF").Total + dCONCEPTOS.Item("DINCAP").Total + dCONCEPTOS.Item("DIASM").Total + dCONCEPTOS.Item("DIAST").Total + dCONCEPTOS.Item("DIASO").Total + dCONCEPTOS.Item("DIASP").Total + dCONCEPTOS.Item("DIASR").Total + dCONCEPTOS.Item("DIASS").Total
                        ' The intermediate result is floored at 0 before the absences are
                        ' subtracted.
                        dCONCEPTOS.Item("DNOM").Total = dDIASNOMINA - dDIASVACACIONES
                        If dCONCEPTOS.Item("DNOM").Total < 0 Then
                            dCONCEPTOS.Item("DNOM").Total = 0
                        End If
                        ' The eight absence Totals are copied into their Cap1 fields, so Cap1
                        ' mirrors the value used in this calculation, whether or not it was
                        ' captured.
                        dCONCEPTOS.Item("DIASF").Cap1 = dCONCEPTOS.Item("DIASF").Total
                        dCONCEPTOS.Item("DINCAP").Cap1 = dCONCEPTOS.Item("DINCAP").Total
                        dCONCEPTOS.Item("DIASM").Cap1 = dCONCEPTOS.Item("DIASM").Total
                        dCONCEPTOS.Item("DIAST").Cap1 = dCONCEPTOS.Item("DIAST").Total
                        dCONCEPTOS.Item("DIASO").Cap1 = dCONCEPTOS.Item("DIASO").Total
                        dCONCEPTOS.Item("DIASP").Cap1 = dCONCEPTOS.Item("DIASP").Total
                        dCONCEPTOS.Item("DIASR").Cap1 = dCONCEPTOS.Item("DIASR").Total
                        dCONCEPTOS.Item("DIASS").Cap1 = dCONCEPTOS.Item("DIASS").Total

                        ' This DAUS covers eight concepts, including DINCAP, DIASM and DIAST,
                        ' which c_DAUS leaves out. Running this method after c_DAUS therefore
                        ' replaces DAUS with the wider sum.
                        dCONCEPTOS.Item("DAUS").Cap1 = dCONCEPTOS.Item("DINCAP").Cap1 + dCONCEPTOS.Item("DIASM").Cap1 + dCONCEPTOS.Item("DIAST").Cap1 _
                            + dCONCEPTOS.Item("DIASF").Cap1 + dCONCEPTOS.Item("DIASO").Cap1 + dCONCEPTOS.Item("DIASP").Cap1 _
                            + dCONCEPTOS.Item("DIASR").Cap1 + dCONCEPTOS.Item("DIASS").Cap1

                        dCONCEPTOS.Item("DAUS").Total = dCONCEPTOS.Item("DINCAP").Total + dCONCEPTOS.Item("DIASM").Total + dCONCEPTOS.Item("DIAST").Total _
                            + dCONCEPTOS.Item("DIASF").Total + dCONCEPTOS.Item("DIASO").Total + dCONCEPTOS.Item("DIASP").Total _
                            + dCONCEPTOS.Item("DIASR").Total + dCONCEPTOS.Item("DIASS").Total

                        dCONCEPTOS.Item("DAUS").Total = dCONCEPTOS.Item("DIASF").Total + dCONCEPTOS.Item("DINCAP").Total + dCONCEPTOS.Item("DIASM").Total + dCONCEPTOS.Item("DIAST").Total + dCONCEPTOS.Item("DIASO").Total + dCONCEPTOS.Item("DIASP").Total + dCONCEPTOS.Item("DIASR").Total + dCONCEPTOS.Item("DIASS").Total
                        ' Trace: DiasTrabajados 15, SEPD 0, DVAC 2 and DIASC 1 give 12, and
                        ' absences totalling 3 then leave DNOM at 9. With absences of 14 the
                        ' result would be -2, which the check below turns into 0.
                        dCONCEPTOS.Item("DNOM").Total = dCONCEPTOS.Item("DNOM").Total - dCONCEPTOS.Item("DAUS").Total

                    End If
                End If
            End If

            ' This floor applies on every path, including a captured or DVIG value below 0.
            If dCONCEPTOS.Item("DNOM").Total < 0 Then
                dCONCEPTOS.Item("DNOM").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & dTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accumulates concept 49 and sets EX49 as the part of it up to a limit. The limit is a daily
    ''' rate times the days in DNOM plus DPEND, and the rate is UMA_Diario when 49's AplicaUma is
    ''' "SI", otherwise SalarioMinimoDf. DNOM must be calculated first.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'para el calculo de  la previsio social
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim LimitesPrevisionSocial As Integer
        Dim Prevision_Social As Double
        Dim dCONCEPTO As CLS_CONCEPTO
        Dim ClaveBuscar As String
        Try
            xCONCEPTOS = mCONCEPTOS

            ' CInt rounds halves to even, so 12.5 days become 12 and 13.5 become 14.
            LimitesPrevisionSocial = CInt(xCONCEPTOS.Item("DNOM").Total + xCONCEPTOS.Item("DPEND").Total)
            ' The rate times days is truncated, not rounded. For example, 100.5 × 7 = 703.5 gives
            ' a limit of 703.
            Prevision_Social = CDbl(Decimal.Truncate(CDec(CDbl(IIf(xCONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * LimitesPrevisionSocial)))
            ' Every concept of the worker is tested against the configured list. Only perception
            ' concepts (TipoConcepto "P") are added.
            For Each dCONCEPTO In mCONCEPTOS
                ' The list is read as comma-terminated keys, and a comma is put before both the
                ' list (without spaces) and the key, so a key matches only a whole entry.
                ClaveBuscar = "," & dCONCEPTO.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), ClaveBuscar) And dCONCEPTO.TipoConcepto.Trim = "P" Then
                    ' Amounts are added onto whatever Total concept 49 already holds when the
                    ' method starts.
                    xCONCEPTOS.Item("49").Total += dCONCEPTO.Total
                End If
            Next
            ' EX49 receives the sum of 49, up to the limit of rate times days.
            If xCONCEPTOS.Item("49").Total > Prevision_Social Then
                ' For example, with a limit of 703, a 49 Total of 900 gives an EX49 of 703, while
                ' a Total of 500 gives 500.
                xCONCEPTOS.Item("EX49").Total = Prevision_Social
            Else
                xCONCEPTOS.Item("EX49").Total = xCONCEPTOS.Item("49").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC's Total either from a nonzero captured Cap1 or from the worker's DiasVacaciones
    ''' when positive. In any other case Total is left untouched.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim dDIAS As Integer
            With mCONCEPTOS
                If .Item("DVAC").Capturado Then
                    ' A captured value of 0 does not reset Total; the previous Total stays.
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                    End If
                Else
                    dDIAS = mTRABAJADOR.DiasVacaciones
                    ' Zero or negative vacation days on the worker leave DVAC's Total as it was.
                    If dDIAS > 0 Then
                        .Item("DVAC").Total = dDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

End Class
