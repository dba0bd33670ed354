' Computes deduction totals and day-count concepts for one worker's payroll, each method reading
' and writing entries of a concept collection looked up by code string. Deduction methods mostly
' copy or combine captured values (Cap1–Cap3, gated by Capturado) into Total. When a day concept
' was not captured, its method counts rows for the worker within a date window in the global
' tables gdtFALTAS, gdtAUSENTISMOSc or gdtINCAPACIDADES, and global gPARAMS02 chooses that window.
' Every method returns Nothing, so results travel only through the collection. Exceptions are
' shown in a message box and not rethrown, so a failed concept leaves its Total as it stood.
Imports System.Windows.Forms

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO
#Region "CONCEPTOS"


#Region "OTRAS DEDUCCIONES"
    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2, Cap3, in that order; e.g. Cap1=0, Cap2=150,
    ''' Cap3=80 gives 150. When all three are zero, no branch runs and Total keeps whatever value it
    ''' already held.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With

        Catch ex As Exception
            ' The error is only displayed; the calculation of the remaining concepts goes on.
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "DESCUENTO TINTORERIA"
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        Try
            With mCONCEPTOS
                ' Only a captured entry sets Total; otherwise Total is left untouched rather than
                ' zeroed.
                If .Item("65A").Capturado = True Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function
#End Region


#Region "RETROACTIVO"
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 counts days that are valued at the worker's daily salary, and Cap2 is added
                ' as a flat amount; e.g. Cap1=3, SueldoDiario=200, Cap2=50 gives 650. There is no
                ' Capturado check, so with both captures at zero Total becomes 0.
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2

            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "DESCUENTO LLAMADAS"
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                ' Same gate as 65A: without a capture, Total keeps its prior value.
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "REPOSICION TARJETA MEDICACENTRO DE SALUD"
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unconditional copy: Total is overwritten with Cap1 on every run, becoming 0 when
                ' nothing was captured.
                .Item("65F").Total = .Item("65F").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "SEGURO DE VIVIENDA"
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' The charge applies only when concept 56 already has a nonzero Total, so
                        ' 56 must be calculated before this method runs. Every reference is fully
                        ' qualified, so the nested With blocks do not change which collection is
                        ' read.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            ' A captured value wins over the automatic premium calculation.
                            If mCONCEPTOS.Item("66").Capturado = True Then
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    ' Reached only when Cap1, Cap2 and Cap3 are all zero, so Total
                                    ' is set to 0 here, unlike concept 65, which leaves Total
                                    ' unchanged in that case.
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' Without a capture, the amount charged so far in the bimester
                                ' (from the annual collection) is compared with the policy premium
                                ' from gPARAMS02, and only the shortfall is charged.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                                    ' At bimester end the remainder is charged; e.g. premium 15,
                                    ' accumulated 10 gives 5.
                                    If mPERIODO.IsBimestreFin = True Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio = True Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    End If
                                Else
                                    ' Premium already reached or exceeded; e.g. premium 15,
                                    ' accumulated 15 gives 0.
                                    mCONCEPTOS.Item("66").Total = 0
                                End If

                            End If
                        Else
                            ' Without concept 56 there is no charge, even if a value was captured
                            ' for 66.
                            mCONCEPTOS.Item("66").Total = 0

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "DEUDORES DIVERSOS1"
    Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unconditional copy of Cap1, so Total is reset on every run; 67B, 69, 73, 85 and
                ' 86 below follow the same pattern.
                .Item("67A").Total = .Item("67A").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DEUDORES DIVERSOS2"
    Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same unconditional copy for the second debtor concept.
                .Item("67B").Total = .Item("67B").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function
#End Region


#Region "NOTAS DE CONSUMO"
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Total always mirrors Cap1.
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Cuota EMME"
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Total always mirrors Cap1.
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "REPOSICION TARJETA VALES"
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total always mirrors Cap1.
                .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "REPOSICION TARJETA NOMINA"
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Total always mirrors Cap1.
                .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "SOBRE GIRO"
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The amount comes from CLS_CONCEPTO.GetSobreGiro, keyed by the trimmed worker
                ' key, the period's current sequence and the period key. It is written into Cap1,
                ' which replaces any captured value on each run before Total mirrors it.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "REDONDEO"
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Applies only to workers whose trimmed, upper-cased payment type is "EFECTIVO";
                ' other workers keep TOTA as is and REDO untouched. TOTA and DEDU must hold their
                ' final values before this runs.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even: 1234.56 gives 1235, 1234.50
                    ' gives 1234, 1235.50 gives 1236.
                    Dim total As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim redondeo As Double = .Item("TOTA").Total - total
                    ' The Double subtraction leaves binary noise (1234.56 − 1235 = −0.43999…), so
                    ' the difference is rounded to cents: −0.44.
                    redondeo = Math.Round(redondeo, 2)
                    .Item("REDO").Total = redondeo
                    .Item("TOTA").Total = total
                    ' DEDU grows by exactly what TOTA lost, so TOTA + DEDU is unchanged; with the
                    ' example above, REDO = −0.44 and DEDU drops by 0.44. A second call finds TOTA
                    ' already whole, writes 0 to REDO and leaves DEDU as is.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region


#Region "COMUNES"

#Region "DIAS AGUINALDO"
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                ' Only a captured entry sets Total.
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS PTU"
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                ' Only a captured entry sets Total; otherwise its prior value stays.
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "DIAS FALTA INJUSTIFICADA"
    ''' <summary>
    ''' Overridable, so a derived class may replace this count. When not captured and PagoVigencia
    ''' is "NO", it counts gdtFALTAS rows of type 'F' for the worker inside the period window and
    ''' stores the count in both Cap1 and Total. With any other PagoVigencia value nothing is
    ''' written.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _T As CLS_TRABAJADORc = mTRABAJADOR
            Dim _C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _P As CLS_PERIODO = mPERIODO
            Dim i_cantidad As Integer = 0
            With _T
                With _C
                    If .Item("DIASF").Capturado = True Then
                        .Item("DIASF").Total = .Item("DIASF").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim s_sql As String
                            Dim d_fechai As DateTime
                            Dim d_fechaf As DateTime
                            ' TipoCorteAusentismo "A" selects the period's cut-off dates; any
                            ' other value selects its start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                d_fechai = _P.FechaCorteInicial
                                d_fechaf = _P.FechaCorteFinal
                            Else
                                d_fechai = _P.FechaInicial
                                d_fechaf = _P.FechaFinal
                            End If
                            ' If the worker's last movement date falls inside the window, counting
                            ' starts there instead; e.g. window 01–15 with last movement on the 05
                            ' counts the 05 to the 15, both ends inclusive.
                            If mTRABAJADOR.FechaUltimoMov >= d_fechai And mTRABAJADOR.FechaUltimoMov <= d_fechaf Then
                                d_fechai = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' DataTable.Select filter: single quotes in the key are doubled so
                            ' they stay inside the literal, and the dates are written as
                            ' day/month/year text.
                            s_sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(d_fechai, "dd/MM/yyyy") & "' and fha194<='" & Format(d_fechaf, "dd/MM/yyyy") & "') and (tipo ='F')"
                            i_cantidad = gdtFALTAS.Select(s_sql).Length
                            ' Periods whose category starts with "S" count at most 6 days; e.g. 8
                            ' matching rows give 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And i_cantidad > 6 Then
                                i_cantidad = 6
                            End If
                            .Item("DIASF").Cap1 = i_cantidad
                            .Item("DIASF").Total = i_cantidad

                        End If

                    End If
                End With
            End With
            ' The result travels through the collection; Nothing is returned.
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function
#End Region

#Region "DIAS PERMISO SIN GOCE APOYO"
    ''' <summary>
    ''' Same flow as DIASF, counting gdtFALTAS rows of type 'U', but with no 6-day limit for "S"
    ''' categories.
    ''' </summary>
    Public Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _T As CLS_TRABAJADORc = mTRABAJADOR
            Dim _C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _P As CLS_PERIODO = mPERIODO
            Dim i_cantidad As Integer = 0
            With _T
                With _C
                    If .Item("DIASU").Capturado = True Then
                        .Item("DIASU").Total = .Item("DIASU").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim s_sql As String
                            Dim d_fechai As DateTime
                            Dim d_fechaf As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                d_fechai = _P.FechaCorteInicial
                                d_fechaf = _P.FechaCorteFinal
                            Else
                                d_fechai = _P.FechaInicial
                                d_fechaf = _P.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= d_fechai And mTRABAJADOR.FechaUltimoMov <= d_fechaf Then
                                d_fechai = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Only the type letter differs from the DIASF filter.
                            s_sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(d_fechai, "dd/MM/yyyy") & "' and fha194<='" & Format(d_fechaf, "dd/MM/yyyy") & "') and (tipo ='U')"
                            i_cantidad = gdtFALTAS.Select(s_sql).Length
                            ' Cap1 is overwritten too, so after this run the entry looks captured
                            ' with the counted value.
                            .Item("DIASU").Cap1 = i_cantidad
                            .Item("DIASU").Total = i_cantidad

                        End If

                    End If
                End With
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DIASU_DiasPermisoSinGoceApoyo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS PERMISO CON GOCE CONTINGENCIA"
    ''' <summary>
    ''' Same flow, but counts rows of type 'Z' in gdtAUSENTISMOSc instead of gdtFALTAS, with no
    ''' 6-day limit.
    ''' </summary>
    Public Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _T As CLS_TRABAJADORc = mTRABAJADOR
            Dim _C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _P As CLS_PERIODO = mPERIODO
            Dim i_cantidad As Integer = 0
            With _T
                With _C
                    If .Item("DIASZ").Capturado = True Then
                        .Item("DIASZ").Total = .Item("DIASZ").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim s_sql As String
                            Dim d_fechai As DateTime
                            Dim d_fechaf As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                d_fechai = _P.FechaCorteInicial
                                d_fechaf = _P.FechaCorteFinal
                            Else
                                d_fechai = _P.FechaInicial
                                d_fechaf = _P.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= d_fechai And mTRABAJADOR.FechaUltimoMov <= d_fechaf Then
                                d_fechai = mTRABAJADOR.FechaUltimoMov
                            End If
                            s_sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(d_fechai, "dd/MM/yyyy") & "' and fha194<='" & Format(d_fechaf, "dd/MM/yyyy") & "') and (tipo ='Z')"
                            ' The table here is gdtAUSENTISMOSc, which uses the same column names
                            ' as gdtFALTAS.
                            i_cantidad = gdtAUSENTISMOSc.Select(s_sql).Length
                            .Item("DIASZ").Cap1 = i_cantidad
                            .Item("DIASZ").Total = i_cantidad

                        End If

                    End If
                End With
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DIASZ_DiasPermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS PERMISO POR PATERNIDAD"
    ''' <summary>
    ''' Unlike its siblings, this method has no PagoVigencia check: an uncaptured entry is always
    ''' recounted from gdtAUSENTISMOSc rows of type 'PP'.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _T As CLS_TRABAJADORc = mTRABAJADOR
            Dim _C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _P As CLS_PERIODO = mPERIODO
            Dim i_cantidad As Integer = 0

            With _T
                With _C
                    If .Item("DPXP").Capturado = True Then
                        .Item("DPXP").Total = .Item("DPXP").Cap1
                    Else
                        Dim s_sql As String
                        Dim d_fechai As DateTime
                        Dim d_fechaf As DateTime
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            d_fechai = _P.FechaCorteInicial
                            d_fechaf = _P.FechaCorteFinal
                        Else
                            d_fechai = _P.FechaInicial
                            d_fechaf = _P.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= d_fechai And mTRABAJADOR.FechaUltimoMov <= d_fechaf Then
                            d_fechai = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The type code has two letters, 'PP'; there is no "S" category limit.
                        s_sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(d_fechai, "dd/MM/yyyy") & "' and fha194<='" & Format(d_fechaf, "dd/MM/yyyy") & "') and (tipo ='PP')"
                        i_cantidad = gdtAUSENTISMOSc.Select(s_sql).Length
                        .Item("DPXP").Cap1 = i_cantidad
                        .Item("DPXP").Total = i_cantidad

                    End If
                End With
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIAS FALTA JUSTIFICADA"
    ''' <summary>
    ''' Same flow as DIASF for gdtFALTAS rows of type 'J', including the 6-day limit for "S"
    ''' categories.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _T As CLS_TRABAJADORc = mTRABAJADOR
            Dim _C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _P As CLS_PERIODO = mPERIODO
            Dim i_cantidad As Integer = 0
            With _T
                With _C
                    If .Item("DIASJ").Capturado = True Then
                        .Item("DIASJ").Total = .Item("DIASJ").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim s_sql As String
                            Dim d_fechai As DateTime
                            Dim d_fechaf As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                d_fechai = _P.FechaCorteInicial
                                d_fechaf = _P.FechaCorteFinal
                            Else
                                d_fechai = _P.FechaInicial
                                d_fechaf = _P.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= d_fechai And mTRABAJADOR.FechaUltimoMov <= d_fechaf Then
                                d_fechai = mTRABAJADOR.FechaUltimoMov
                            End If
                            s_sql = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(d_fechai, "dd/MM/yyyy") & "' and fha194<='" & Format(d_fechaf, "dd/MM/yyyy") & "') and (tipo ='J')"
                            i_cantidad = gdtFALTAS.Select(s_sql).Length
                            ' e.g. category "S…" with 7 matching rows stores 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And i_cantidad > 6 Then
                                i_cantidad = 6
                            End If
                            .Item("DIASJ").Cap1 = i_cantidad
                            .Item("DIASJ").Total = i_cantidad

                        End If

                    End If
                End With
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DIAS INCAP. ENFERMEDAD GRAL"
    ''' <summary>
    ''' Counts incapacity rows from gdtINCAPACIDADES with type 'I' and classification 'E'. Its
    ''' window follows TipoCorteIncapacidades rather than the absenteeism setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _T As CLS_TRABAJADORc = mTRABAJADOR
            Dim _C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _P As CLS_PERIODO = mPERIODO
            Dim i_cantidad As Integer = 0
            With _T
                With _C
                    If .Item("DINCAP").Capturado = True Then
                        .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then

                            Dim s_sql As String
                            Dim d_fechai As DateTime
                            Dim d_fechaf As DateTime
                            ' "A" selects the cut-off dates, as in the absence methods, but under
                            ' this separate parameter.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                d_fechai = _P.FechaCorteInicial
                                d_fechaf = _P.FechaCorteFinal
                            Else
                                d_fechai = _P.FechaInicial
                                d_fechaf = _P.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= d_fechai And mTRABAJADOR.FechaUltimoMov <= d_fechaf Then
                                d_fechai = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' This table uses different column names: CLAVE_TRABAJADOR and FECHA.
                            s_sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(d_fechai, "dd/MM/yyyy") & "' and FECHA<='" & Format(d_fechaf, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            i_cantidad = gdtINCAPACIDADES.Select(s_sql).Length
                            ' The category is trimmed before its first character is taken, so
                            ' leading spaces do not hide an "S".
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And i_cantidad > 6 Then
                                i_cantidad = 6
                            End If
                            .Item("DINCAP").Cap1 = i_cantidad
                            .Item("DINCAP").Total = i_cantidad
                        End If


                    End If
                End With
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
#End Region

#Region " DIAS INCAP. POR MATERNIDAD"
    ''' <summary>
    ''' Same as DINCAP but for classification 'M', with the window from TipoCorteIncapacidades and
    ''' the 6-day limit for "S" categories.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _T As CLS_TRABAJADORc = mTRABAJADOR
            Dim _C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _P As CLS_PERIODO = mPERIODO
            Dim i_cantidad As Integer = 0
            With _T
                With _C
                    If .Item("DIASM").Capturado = True Then
                        .Item("DIASM").Total = .Item("DIASM").Cap1
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim s_sql As String
                            Dim d_fechai As DateTime
                            Dim d_fechaf As DateTime
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                d_fechai = _P.FechaCorteInicial
                                d_fechaf = _P.FechaCorteFinal
                            Else
                                d_fechai = _P.FechaInicial
                                d_fechaf = _P.FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= d_fechai And mTRABAJADOR.FechaUltimoMov <= d_fechaf Then
                                d_fechai = mTRABAJADOR.FechaUltimoMov
                            End If
                            s_sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(d_fechai, "dd/MM/yyyy") & "' and FECHA<='" & Format(d_fechaf, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            i_cantidad = gdtINCAPACIDADES.Select(s_sql).Length
                            ' The category is not trimmed here, so its first character is tested
                            ' exactly as stored.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And i_cantidad > 6 Then
                                i_cantidad = 6
                            End If
                            .Item("DIASM").Cap1 = i_cantidad
                            .Item("DIASM").Total = i_cantidad

                        End If
                    End If
                End With
            End With
            Return Nothing
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
#End Region


#End Region

End Class
