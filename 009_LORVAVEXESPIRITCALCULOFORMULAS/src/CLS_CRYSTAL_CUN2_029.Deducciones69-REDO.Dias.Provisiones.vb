' Fills in the Total, and sometimes Cap1, of entries in a concept collection for one worker in one
' period, with each method handling one concept code. Most methods copy a captured amount from
' Cap1 into Total only when the entry is flagged Capturado, and otherwise leave Total untouched.
' The rest derive values: hours turned into money from the daily wage, an amount fetched per
' worker and period, cash rounding that moves cents between TOTA, REDO and DEDU, and day counts
' taken from shared absence and incapacity tables within a date window, capped by payroll type or
' category. The provision methods only forward their arguments, including an annual concept
' collection, to MOD_FUNCIONES. Each method with a Try block shows its own exceptions in a message
' box instead of rethrowing them, so a failure in one concept does not stop the caller.
Imports MinetraCore.v5._2._5._2
Imports MinetraLogic.v5._2._5._2
Imports Evrera.v5._2._5._2
Imports Espirit_INVERT
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO

#Region " P- TIPOS DE PAGO "

    ''' <summary>
    ''' Copies the captured amount Cap1 into Total only when concept 78A is flagged Capturado. When
    ''' it is not, Total keeps whatever it already held. The single-line concept methods that follow
    ''' repeat this pattern, each for its own code.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("78A").Capturado = True Then .Item("78A").Total = .Item("78A").Cap1

            End With

        Catch ex As Exception
            ' Any exception raised inside, for instance by the lookup of the entry, is shown with
            ' the method name and swallowed, so the caller goes on with the next concept.
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same captured-amount copy, keyed on 79. mTRABAJADOR and mPERIODO are accepted only to keep
    ''' the shared signature and are not read.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("79").Capturado = True Then .Item("79").Total = .Item("79").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try

    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("80").Capturado = True Then .Item("80").Total = .Item("80").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try

    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("81").Capturado = True Then .Item("81").Total = .Item("81").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("82").Capturado = True Then .Item("82").Total = .Item("82").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("83").Capturado = True Then .Item("83").Total = .Item("83").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("84").Capturado = True Then .Item("84").Total = .Item("84").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function


    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("84A").Capturado = True Then .Item("84A").Total = .Item("84A").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function


#End Region

    ''' <summary>
    ''' This method sits outside the region but follows the same captured-copy pattern for concept
    ''' 69.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("69").Capturado = True Then .Item("69").Total = .Item("69").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("73").Capturado = True Then .Item("73").Total = .Item("73").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns captured hours or a captured amount into the Total of concept 77.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' Total is reset to 0 first, so a non-captured entry, or one whose Cap1 and
                    ' Cap2 are both 0, ends at zero instead of keeping an earlier value.
                    .Item("77").Total = 0
                    If .Item("77").Capturado = True Then
                        If .Item("77").Cap1 <> 0 Then
                            ' Cap1 is taken as hours. The daily wage divided by 8 gives the hourly
                            ' rate, so SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 = 150.
                            .Item("77").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("77").Cap1

                        End If
                        ' A nonzero Cap2 is a direct amount. It replaces any hour-based result
                        ' because it is checked after Cap1, so Cap1 3 with Cap2 90 ends with Total
                        ' 90.
                        If .Item("77").Cap2 <> 0 Then
                            .Item("77").Total = .Item("77").Cap2

                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then .Item("85").Total = .Item("85").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then .Item("86").Total = .Item("86").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("87").Capturado = True Then .Item("87").Total = .Item("87").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("90").Capturado = True Then .Item("90").Total = .Item("90").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("91").Capturado = True Then .Item("91").Total = .Item("91").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fetches the amount for concept 99 instead of relying on capture.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Cap1 is overwritten with the value from CLS_CONCEPTO.GetSobreGiro on every call,
                ' regardless of Capturado, so a manually captured value does not survive. The
                ' lookup uses the trimmed worker key, the period's current sequence and the period
                ' key.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net total to whole units for cash-paid workers and books the cut-off cents as
    ''' REDO. It rounds whatever TOTA holds when it is called, so TOTA and DEDU must already be
    ''' computed.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Only workers whose TipoPago, trimmed and upper-cased, equals EFECTIVO are
                ' rounded. For everyone else TOTA, REDO and DEDU are left as they are.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    ' Math.Round with no mode rounds halves to even, so 1234.50 gives 1234 and
                    ' 1235.50 gives 1236.
                    Dim mTOTA As Double = Round(.Item("TOTA").Total, 0)
                    ' The remainder is what rounding removed: 1234.37 gives TOTA 1234 and REDO
                    ' 0.37, while 1234.62 gives TOTA 1235 and REDO -0.38.
                    Dim mREDO As Double = .Item("TOTA").Total - mTOTA

                    ' Rounded to two decimals to drop floating-point noise left by the
                    ' subtraction, so a result such as 0.36999 becomes 0.37.
                    mREDO = Round(mREDO, 2)

                    .Item("REDO").Total = mREDO
                    .Item("TOTA").Total = mTOTA
                    ' The remainder is added to DEDU, so the amount taken off TOTA reappears as a
                    ' deduction, and a negative remainder lowers DEDU. A second call finds TOTA
                    ' already whole, sets REDO to 0 and adds nothing.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#Region " D- DIAS "

    ''' <summary>
    ''' Aguinaldo days come only from capture here. A non-captured entry keeps its existing Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("DAGU").Capturado = True Then .Item("DAGU").Total = .Item("DAGU").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-only rule for the PTU days concept.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("DPTU").Capturado = True Then .Item("DPTU").Total = .Item("DPTU").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "PROVISIONES"

    ''' <summary>
    ''' Delegates entirely to the MOD_FUNCIONES method of the same name and also passes the annual
    ''' collection mANUALES. There is no Try here, so exceptions from the delegate reach the caller.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Call MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

    End Function

    ''' <summary>
    ''' Forwards to MOD_FUNCIONES in the same way, with no local handling.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Call MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

    End Function

    ''' <summary>
    ''' Forwards to MOD_FUNCIONES in the same way, with no local handling.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Call MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

    End Function

#End Region

#Region " D- FALTAS E INCAPACIDADES "

    ''' <summary>
    ''' Counts unjustified absence days for the worker in the period's window, unless a value was
    ''' captured.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSELECT As String
                        Dim mDiasFaltas As Integer = 0
                        ' A captured value wins: Cap1 goes to Total and the absence table is not
                        ' read.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim fi, ff As DateTime


                            ' With TipoCorteAusentismo "A" the window is the period's cut-off
                            ' dates. Any other setting uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = .FechaCorteInicial
                                ff = .FechaCorteFinal
                            Else
                                fi = .FechaInicial
                                ff = .FechaFinal
                            End If


                            ' If the worker's last movement falls inside the window, counting
                            ' starts there, so earlier absences are dropped. For example, a window
                            ' of the 1st to the 15th with a movement on the 10th counts the 10th
                            ' to the 15th. A movement date outside the window leaves the window
                            ' unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                fi = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' Single quotes in the worker key are doubled so the key stays one
                            ' literal in the DataTable filter expression. Both bounds are
                            ' inclusive and are written as dd/MM/yyyy text.
                            mSELECT = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' The number of matching gdtFALTAS rows with tipo 'F' becomes the day
                            ' count.
                            mDiasFaltas = gdtFALTAS.Select(mSELECT).Length
                            ' For payroll type key "1" the count is capped at 6, so 9 matching
                            ' rows give 6. Other payroll types are not capped.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDiasFaltas > 6 Then
                                mDiasFaltas = 6
                            End If

                            ' Both Cap1 and Total receive the count, so afterwards Cap1 holds the
                            ' calculated value rather than a captured one.
                            mCONCEPTOS.Item("DIASF").Cap1 = mDiasFaltas
                            mCONCEPTOS.Item("DIASF").Total = mDiasFaltas


                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts paternity leave days from gdtAUSENTISMOSc, unless a value was captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSELECT As String
                        Dim mDAusentismo As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            ' Unlike the unjustified absence count, there is no PagoVigencia
                            ' check: when the value is not captured, the count is always
                            ' recomputed.
                            Dim fi, ff As DateTime

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fi = .FechaCorteInicial
                                ff = .FechaCorteFinal
                            Else
                                fi = .FechaInicial
                                ff = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                fi = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Uses the same window and last-movement rules as the absence count
                            ' but counts rows of tipo 'PP', and applies no cap.
                            mSELECT = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fi, "dd/MM/yyyy") & "' and fha194<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            mDAusentismo = gdtAUSENTISMOSc.Select(mSELECT).Length


                            mCONCEPTOS.Item("DPXP").Cap1 = mDAusentismo
                            mCONCEPTOS.Item("DPXP").Total = mDAusentismo


                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES, with category-based caps.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSELECT As String
                        Dim mDiasIncapacidad As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim fi, ff As DateTime


                            ' The window follows TipoCorteIncapacidades, not the
                            ' TipoCorteAusentismo setting used by the absence counts.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fi = .FechaCorteInicial
                                ff = .FechaCorteFinal
                            Else
                                fi = .FechaInicial
                                ff = .FechaFinal
                            End If


                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                fi = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' This table has its own column names. Only rows with tipo 'I' and
                            ' clasificacion 'E' for this worker within the window are counted.
                            mSELECT = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            mDiasIncapacidad = gdtINCAPACIDADES.Select(mSELECT).Length
                            ' A Categoria starting with S caps the count at 6 days.
                            If Mid(.Categoria, 1, 1) = "S" And mDiasIncapacidad > 6 Then
                                mDiasIncapacidad = 6
                            End If


                            ' A Categoria starting with Q caps the count at 15 only when
                            ' CategoriaFactor is "C" and PagoConfianza is on. For example, 20 rows
                            ' give 15 in that case and stay 20 if either condition fails.
                            If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And mDiasIncapacidad > 15 Then
                                mDiasIncapacidad = 15
                            End If

                            ' Cap1 and Total both take the capped count.
                            mCONCEPTOS.Item("DINCAP").Cap1 = mDiasIncapacidad
                            mCONCEPTOS.Item("DINCAP").Total = mDiasIncapacidad


                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts maternity incapacity days the same way as the general-illness count, with the same
    ''' two caps.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSELECT As String
                        Dim mDiasIncapacidad As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim fi, ff As DateTime


                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fi = .FechaCorteInicial
                                ff = .FechaCorteFinal
                            Else
                                fi = .FechaInicial
                                ff = .FechaFinal
                            End If


                            If mTRABAJADOR.FechaUltimoMov >= fi And mTRABAJADOR.FechaUltimoMov <= ff Then
                                fi = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' The only difference from the general-illness count is the
                            ' clasificacion 'M' filter. The window source and the last-movement
                            ' start are identical.
                            mSELECT = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(fi, "dd/MM/yyyy") & "' and FECHA<='" & Format(ff, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            mDiasIncapacidad = gdtINCAPACIDADES.Select(mSELECT).Length
                            ' Same 6-day cap for categories starting with S.
                            If Mid(.Categoria, 1, 1) = "S" And mDiasIncapacidad > 6 Then
                                mDiasIncapacidad = 6
                            End If


                            ' Same conditional 15-day cap for Q categories with factor "C" when
                            ' PagoConfianza is on.
                            If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And mDiasIncapacidad > 15 Then
                                mDiasIncapacidad = 15
                            End If

                            mCONCEPTOS.Item("DIASM").Cap1 = mDiasIncapacidad
                            mCONCEPTOS.Item("DIASM").Total = mDiasIncapacidad


                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

#End Region

End Class
