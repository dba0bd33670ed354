' Fills in the Total, and sometimes Cap1, of individual payroll concepts for one worker in one
' period. Each method reads the worker, the period and the shared concept collection, and writes
' back into that collection under a fixed string key. Most methods only promote a hand-captured
' amount (Cap1) into Total when the concept is flagged Capturado; the rest derive values from the
' worker's salary, other concepts' totals, a CLS_CONCEPTO lookup or counts of rows in the
' in-memory tables held by MOD_TABLAS. Order matters because values flow through the collection:
' the union-fee method reads DNOM, and the rounding method reads TOTA and adds to DEDU, so those
' must already hold their final figures. Every exception is shown in a message box and swallowed,
' and no method returns a value, so callers see only what was written into the collection before
' the failure.
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS.REPORTERIA.CRYSTAL
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Data.SqlClient


Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

#Region "F97"

    ''' <summary>
    ''' A captured amount wins. Otherwise only workers whose type starts with "SM" get a computed
    ''' fee, and only in companies 001, 002 and 004; every other case leaves Total as it was. Both
    ''' this method and d_77_HrsNoLaboradas_ write concept "77", so whichever runs later decides its
    ''' value.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid takes the first two characters of the trimmed type; a type shorter
                        ' than two characters simply fails the comparison.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If (.ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002") Then
                                ' Five percent of the daily salary for each day counted in DNOM,
                                ' which must be computed first: SueldoDiario 400 and DNOM 15 give
                                ' 400 × 0.05 × 15 = 300.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            If (.ClaveCompania.Trim = "004") Then
                                ' Company 004 gets a flat 284 regardless of salary or days.
                                mCONCEPTOS.Item("77").Total = 284
                            End If

                        End If
                    End If

                End With
            End With
        Catch ex As Exception
            ' The error is shown to the user and swallowed, so the run continues with whatever
            ' Total held before the failure; every method here handles errors the same way.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F98"

    ''' <summary>
    ''' Capture-only concept: when Capturado is False, Total is not touched, so it keeps any value
    ''' it already had in the collection.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F98A"

    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F99"

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F100"


    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "F101"

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F102"

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F103"

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F194"

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F194A"

    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F69"

    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F73"

    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F77"

    ''' <summary>
    ''' Turns captured absent hours into an amount, or takes a captured fixed amount instead.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    ' Resetting Total to 0 first means an uncaptured concept ends at zero, unlike
                    ' the capture-only concepts, which keep their prior Total.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is treated as hours at a rate of one eighth of the daily
                            ' salary: SueldoDiario 400 gives 50 per hour, so 3 hours make 150.
                            mCONCEPTOS.Item("77").Total = (mTRABAJADOR.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            ' A nonzero Cap2 replaces the hour-based amount outright, even when
                            ' Cap1 was also captured; with both at zero, Total stays 0.
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F79"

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

#End Region

#Region "F80"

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

#End Region

#Region "F81"

    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "DEDUCCIONES"

#Region "F106"

    ''' <summary>
    ''' Deduction concepts 90 and 91 follow the same capture-only rule as the concepts above.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F107"

    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "PROVISIONES"

#Region "F114"

    ''' <summary>
    ''' The Capturado flag plays no part here: Cap1 is always overwritten by what
    ''' CLS_CONCEPTO.GetSobreGiro returns for the trimmed worker key, the period's current sequence
    ''' and the period key, and Total mirrors it.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F116"

    ''' <summary>
    ''' Rounding happens only for cash pay, with TipoPago compared to "EFECTIVO" after trimming and
    ''' upper-casing; other pay types leave TOTA, REDO and DEDU untouched.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    'Redondeo Total
                    Dim intREDO, intTOTA As Double
                    intTOTA = .Item("TOTA").Total
                    intREDO = .Item("TOTA").Total
                    ' Math.Round with no mode rounds halves to even: 1234.56 becomes 1235, 1234.40
                    ' becomes 1234 and 1234.50 becomes 1234.
                    intTOTA = Math.Round(intTOTA, 0)
                    ' REDO is the amount removed by rounding, so it can be negative: 1234.56 −
                    ' 1235 = −0.44, while 1234.40 − 1234 = 0.40.
                    intREDO = intREDO - intTOTA
                    ' Rounding the difference to cents drops the floating-point residue of the
                    ' subtraction, so a value like 0.4000000000001 is stored as 0.40.
                    intREDO = Math.Round(intREDO, 2)
                    .Item("REDO").Total = intREDO
                    .Item("TOTA").Total = intTOTA
                    ' The adjustment is added to DEDU. A second call finds TOTA already whole, so
                    ' it sets REDO to 0 and adds nothing.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

#Region "CONSULTAS"


#Region "F154"

    ''' <summary>
    ''' The DAGU and DPTU day concepts come only from capture; unlike DIASF and the counts below, no
    ''' table lookup fills them when nothing is captured.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F155"

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F156 DIASF "

    ''' <summary>
    ''' Counts the worker's rows of tipo 'F' in MOD_TABLAS.gdtFALTAS within a date window, unless a
    ''' value was captured. When gPARAMS02.PagoVigencia is anything but "NO" and nothing is
    ''' captured, neither Cap1 nor Total is written.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim strSQL As String = "", FechaIni As Date
                        Dim FechaFin As Date
                        Dim Valor As Integer
                        Valor = 0

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1

                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                ' "A" selects the period's cut-off dates; any other value uses the
                                ' period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaIni = mPERIODO.FechaCorteInicial
                                    FechaFin = mPERIODO.FechaCorteFinal
                                Else
                                    FechaIni = mPERIODO.FechaInicial
                                    FechaFin = mPERIODO.FechaFinal
                                End If

                                ' If the worker's last movement falls inside the window, both ends
                                ' inclusive, counting starts from that date and earlier rows are
                                ' excluded: for a window from the 1st to the 15th with a last
                                ' movement on the 8th, only the 8th to the 15th are counted.
                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                    FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This is a DataTable filter expression, not a query sent to a
                                ' server. Doubling single quotes keeps a key containing an
                                ' apostrophe from ending the string literal early. Dates are
                                ' written day first, as dd/MM/yyyy.
                                strSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                "(fha194>='" & Format(FechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='F')"

                                ' The result is the number of matching rows, not a sum of any
                                ' column.
                                Valor = MOD_TABLAS.gdtFALTAS.Select(strSQL).Length

                                ' For ClaveTipoNomina "1" the count is capped at 6, so eight
                                ' matching rows become 6; other values keep the full count.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Valor > 6 Then
                                    Valor = 6
                                End If


                                ' Both Cap1 and Total receive the count, so later formulas that
                                ' read either field see the same value.
                                mCONCEPTOS.Item("DIASF").Cap1 = Valor
                                mCONCEPTOS.Item("DIASF").Total = Valor

                            End If

                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

#End Region

#Region "F158 DPXP"

    ''' <summary>
    ''' Uses the same window and last-movement rule as the DIASF count, but reads tipo 'PP' rows
    ''' from MOD_TABLAS.gdtAUSENTISMOSc, runs whatever gPARAMS02.PagoVigencia holds and applies no
    ''' cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim strSQL As String = "", FechaIni As Date
                        Dim FechaFin As Date
                        Dim ValorPX As Integer
                        ValorPX = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1

                        Else

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaIni = mPERIODO.FechaCorteInicial
                                FechaFin = mPERIODO.FechaCorteFinal
                            Else
                                FechaIni = mPERIODO.FechaInicial
                                FechaFin = mPERIODO.FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                FechaIni = mTRABAJADOR.FechaUltimoMov
                            End If


                            strSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                            "(fha194>='" & Format(FechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and " &
                            "(tipo ='PP')"

                            ' A worker with no matching rows gets 0 written to both Cap1 and
                            ' Total, replacing any earlier value.
                            ValorPX = MOD_TABLAS.gdtAUSENTISMOSc.Select(strSQL).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = ValorPX
                            mCONCEPTOS.Item("DPXP").Total = ValorPX
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

#Region "F159"

    ''' <summary>
    ''' Counts rows of tipo 'I' and clasificacion 'E' in MOD_TABLAS.gdtINCAPACIDADES, with the
    ''' window chosen by gPARAMS02.TipoCorteIncapacidades rather than the absence setting. Like
    ''' DIASF, it writes nothing when PagoVigencia is not "NO" and nothing is captured.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim strSQL As String = "", FechaIni As Date
                        Dim FechaFin As Date

                        Dim ValorINC As Integer
                        ValorINC = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1

                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaIni = mPERIODO.FechaCorteInicial
                                    FechaFin = mPERIODO.FechaCorteFinal
                                Else
                                    FechaIni = mPERIODO.FechaInicial
                                    FechaFin = mPERIODO.FechaFinal
                                End If


                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                    FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This table is filtered on its CLAVE_TRABAJADOR and FECHA columns
                                ' instead of cve146 and fha194; the apostrophe escaping and
                                ' day-first date format are the same.
                                strSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                "(FECHA>='" & Format(FechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='I') and (clasificacion = 'E')"

                                ValorINC = MOD_TABLAS.gdtINCAPACIDADES.Select(strSQL).Length

                                ' A period category starting with "S" caps the count at 6, so nine
                                ' rows become 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And ValorINC > 6 Then
                                    ValorINC = 6
                                End If

                                ' A category starting with "Q" caps the count at 15, but only when
                                ' the worker's CategoriaFactor is "C" and gPARAMS02.PagoConfianza
                                ' is set: 18 rows then become 15, and stay 18 for any other
                                ' factor.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If ValorINC > 15 Then
                                        ValorINC = 15
                                    End If
                                End If

                                mCONCEPTOS.Item("DINCAP").Cap1 = ValorINC
                                mCONCEPTOS.Item("DINCAP").Total = ValorINC

                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

#End Region

#Region "F444"

    ''' <summary>
    ''' Works like c_DINCAP_DiasIncapacidadEG, including the window choice and the 6 and 15 caps,
    ''' except that it counts rows with clasificacion 'M' and writes concept DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim strSQL As String = "", FechaIni As Date
                        Dim FechaFin As Date

                        Dim ValorINC As Integer
                        ValorINC = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1

                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaIni = mPERIODO.FechaCorteInicial
                                    FechaFin = mPERIODO.FechaCorteFinal
                                Else
                                    FechaIni = mPERIODO.FechaInicial
                                    FechaFin = mPERIODO.FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then
                                    FechaIni = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter differs from the DINCAP one only in clasificacion
                                ' 'M', so a row is counted by at most one of the two methods.
                                strSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " &
                                "(FECHA>='" & Format(FechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and " &
                                "(tipo ='I') and (clasificacion = 'M')"

                                ValorINC = MOD_TABLAS.gdtINCAPACIDADES.Select(strSQL).Length

                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And ValorINC > 6 Then
                                    ValorINC = 6
                                End If

                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                    If ValorINC > 15 Then
                                        ValorINC = 15
                                    End If
                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = ValorINC
                                mCONCEPTOS.Item("DIASM").Total = ValorINC
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
