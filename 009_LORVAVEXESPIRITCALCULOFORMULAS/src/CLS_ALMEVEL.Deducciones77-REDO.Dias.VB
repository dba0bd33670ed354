Imports CONSISE

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO


#Region "CONCEPTOS CORRESPONDIENTES A LAS FALTAS Y/O AUSENTISMOS"

    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("77").Total = 0
                If .Item("77").Capturado Then
                    If .Item("77").Cap1 <> 0 Then
                        .Item("77").Total = (mTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1
                    End If
                    If .Item("77").Cap2 <> 0 Then
                        .Item("77").Total = .Item("77").Cap2
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CantidadEntera As Double
            Dim CantidadTotal As Double
            Dim CantidadDecimal As Double

            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    CantidadTotal = .Item("TOTA").Total
                    CantidadEntera = Math.Round(CantidadTotal)
                    CantidadDecimal = CantidadTotal - CantidadEntera
                    CantidadDecimal = Math.Round(CantidadDecimal, 2)

                    .Item("REDO").Total = CantidadDecimal
                    .Item("TOTA").Total = CantidadEntera

                    'DEDUCCIONES INCREMENTADAS POR EL REDONDEO
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                        Dim vFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                        vDIAS = (gdtFALTAS.Select(vFiltro)).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDIAS > 6 Then
                            vDIAS = 6
                        End If
                        .Item("DIASF").Cap1 = vDIAS
                        .Item("DIASF").Total = vDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DPXP").Capturado Then
                    .Item("DPXP").Total = .Item("DPXP").Cap1
                Else
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                    Dim vFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                    vDIAS = (gdtAUSENTISMOSc.Select(vFiltro)).Length
                    .Item("DPXP").Cap1 = vDIAS
                    .Item("DPXP").Total = vDIAS
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                        Dim vFiltro As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I')"
                        vDIAS = (gdtINCAPACIDADES.Select(vFiltro)).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDIAS >= 6 Then
                            vDIAS = 7
                        End If
                        .Item("DINCAP").Cap1 = vDIAS
                        .Item("DINCAP").Total = vDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function


    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DIASM").Capturado Then
                    .Item("DIASM").Total = .Item("DIASM").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                        Dim vFiltro As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='M')"
                        vDIAS = (gdtINCAPACIDADES.Select(vFiltro)).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDIAS > 6 Then
                            vDIAS = 6
                        End If
                        .Item("DIASM").Cap1 = vDIAS
                        .Item("DIASM").Total = vDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DIAST").Capturado Then
                    .Item("DIAST").Total = .Item("DIAST").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        If gPARAMS02.TipoCorteIncapacidades = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                        Dim vFiltro As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='T')"
                        vDIAS = (gdtINCAPACIDADES.Select(vFiltro)).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDIAS > 6 Then
                            vDIAS = 6
                        End If
                        .Item("DIAST").Cap1 = vDIAS
                        .Item("DIAST").Total = vDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DIASO").Capturado Then
                    .Item("DIASO").Total = .Item("DIASO").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                        Dim vFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                        vDIAS = (gdtFALTAS.Select(vFiltro)).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDIAS > 6 Then
                            vDIAS = 6
                        End If
                        .Item("DIASO").Cap1 = vDIAS
                        .Item("DIASO").Total = vDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DIASP").Capturado Then
                    .Item("DIASP").Total = .Item("DIASP").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                        Dim vFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                        vDIAS = (gdtFALTAS.Select(vFiltro)).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDIAS > 6 Then
                            vDIAS = 6
                        End If
                        .Item("DIASP").Cap1 = vDIAS
                        .Item("DIASP").Total = vDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DIASR").Capturado Then
                    .Item("DIASR").Total = .Item("DIASR").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                        Dim vFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                        vDIAS = (gdtFALTAS.Select(vFiltro)).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDIAS > 6 Then
                            vDIAS = 6
                        End If
                        .Item("DIASR").Cap1 = vDIAS
                        .Item("DIASR").Total = vDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DIASS").Capturado Then
                    .Item("DIASS").Total = .Item("DIASS").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                        Dim vFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                        vDIAS = (gdtFALTAS.Select(vFiltro)).Length
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDIAS > 6 Then
                            vDIAS = 6
                        End If
                        .Item("DIASS").Cap1 = vDIAS
                        .Item("DIASS").Total = vDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim FechaInicial As Date
                    Dim FechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = mPERIODO.FechaCorteInicial
                        FechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicial = mPERIODO.FechaInicial
                        FechaFinal = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                    '13.01.2020
                    'SE INLCUIA LA FALTA INJUSTIFICADA EN EL TOTAL DE DIAS DE AUSENTISMOS(SE ENVIA A CUENTAS POR PAGAR PARTE PATRONAL DEL INFONAVIT)
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vDIAS As Integer = 0
                If .Item("DIASC").Capturado Then
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim FechaInicial As Date
                        Dim FechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaInicial = mPERIODO.FechaCorteInicial
                            FechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            FechaInicial = mPERIODO.FechaInicial
                            FechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= FechaInicial And mTRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = mTRABAJADOR.FechaUltimoMov
                        Dim vFiltro As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                        vDIAS = (gdtAUSENTISMOSc.Select(vFiltro)).Length
                        .Item("DIASC").Total = vDIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
#End Region

End Class
