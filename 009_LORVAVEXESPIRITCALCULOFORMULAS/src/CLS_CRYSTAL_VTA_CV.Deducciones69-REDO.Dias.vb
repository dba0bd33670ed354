' Payroll routines, each taking a worker, a period and the concept collection and writing the
' Total (and sometimes Cap1) of one concept looked up by key in that collection. Most routines
' copy the captured amount Cap1 into Total when the concept is marked Capturado. A few compute
' values: union dues from daily salary and the DNOM total, hours not worked, an overdraft amount
' from CLS_CONCEPTO.GetSobreGiro, a cash-payment rounding that rewrites TOTA, REDO and DEDU, and
' day counts taken from the global tables gdtFALTAS, gdtAUSENTISMOSc and gdtINCAPACIDADES within a
' date window chosen by gPARAMS02. Routines that read DNOM, TOTA or DEDU depend on those concepts
' already holding their values when they are called. Every routine catches its own exceptions,
' shows them in a message box and returns Nothing.
Imports System.Data.SqlClient
Imports LORVAVEX.MODELO.CONTROL
Imports LORVAVEX.MODELO.REPORTE
Imports LORVAVEX.MODELO
Imports LORVAVEX.ESPIRIT.OBJETOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.REPORTES
Imports LORVAVEX.ESPIRIT.CALCULO.MODULOS.CP

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

    '=====================================================================
    '77 CUOTA SINDICAL MUSICOS
    '=====================================================================
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured amount wins outright; otherwise dues are charged only to worker types
        ' starting with "SM", and only for companies 001, 002 and 004. Any other combination
        ' leaves Total as it already was.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid takes the first two characters of the trimmed type, so "SMX" matches
                        ' while "S" yields "S" and does not.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' Five percent of the daily salary per day in DNOM, which must
                                ' already be computed. Example: SueldoDiario 400 and DNOM 15 give
                                ' 400 × 0.05 × 15 = 300.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            If .ClaveCompania.Trim = "004" Then
                                ' Company 004 pays a flat 284 whatever the salary or number of
                                ' days.
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The exception is reported and swallowed, so the payroll run continues with Total
            ' possibly unchanged.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '78 ESTACIONAMIENTO
    '=====================================================================
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When the concept is not captured, Total is not touched and keeps whatever the
                ' collection held before this call.
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '78A PAGO_BOLETOS_AVION
    '=====================================================================
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is copied verbatim, with no rounding or sign check.
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '79 AGUINALDO SINDICATO
    '=====================================================================
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same captured-only rule: the amount exists only if it was entered by hand.
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '80 AYUDA PRO FAMILIAR
    '=====================================================================
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A missing key "80" in the collection raises an exception here, which the Catch
                ' below reports.
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '81 MULTA SINDICAL
    '=====================================================================
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copies the captured amount; no worker or period data is consulted.
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '82 GASTOS MEDICOS MENORES
    '=====================================================================
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy; mTRABAJADOR and mPERIODO are accepted but unused.
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '83 GASTOS MEDICOS MAYORES
    '=====================================================================
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy, identical in shape to concept 82.
                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '84 DUPLICADO GAFETE
    '=====================================================================
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy of the entered amount.
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '84A LITE_SUPPORT
    '=====================================================================
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for key "84A".
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function

    '=====================================================================
    '69 NotasConsumo
    '=====================================================================
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy; there is no computed fallback.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '73 CuotaEMME
    '=====================================================================
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy of Cap1 into Total.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    '=====================================================================
    '77 HrsNoLaboradas
    '=====================================================================
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Writes concept "77", the same key as d_77_CUOTA_SINDICAL_MUSICOS_, so whichever of the
        ' two runs last determines the value.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Total is reset first, so an uncaptured concept ends at zero here rather than
                    ' keeping an earlier value.
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is read as hours, priced at one eighth of the daily salary.
                            ' Example: SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150.
                            mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' Cap2 is checked after Cap1 and replaces the hours-based amount when
                        ' nonzero. Example: Cap1 3 and Cap2 120 give Total 120.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    '=====================================================================
    '85 ReposicionTarjetaVales
    '=====================================================================
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy of the entered amount.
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
                ' Captured-only copy for key "86".
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '87 FondoFijo
    '=====================================================================
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for key "87".
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '90 DESCUENTO ANTICIPO DE NOMINAS
    '=====================================================================
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy of the advance to be discounted.
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '=====================================================================
    '91 COMISIONES SOBRE VENTA
    '=====================================================================
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured-only copy for key "91".
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function

    '=====================================================================
    '99 SOBREGIRO
    '=====================================================================
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Runs without checking Capturado, so any hand-entered Cap1 is overwritten
                        ' by the value looked up from the worker key, the current sequence and the
                        ' period key.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        ' Total mirrors the looked-up amount exactly.
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    '=====================================================================
    'REDO REDONDEO
    '=====================================================================
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rounding applies only to cash payments; the comparison ignores case and
                ' surrounding spaces.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim Total As Double, Red As Double
                    ' Math.Round with zero decimals uses the .NET default midpoint rounding to
                    ' even, so 1234.50 becomes 1234 while 1235.50 becomes 1236.
                    Total = Math.Round(.Item("TOTA").Total, 0)
                    ' The remainder is the part removed from TOTA. Example: 1234.56 rounds to
                    ' 1235, giving -0.44; 1234.40 rounds to 1234, giving 0.40.
                    Red = .Item("TOTA").Total - Total
                    ' Rounding to two decimals strips floating-point residue such as
                    ' -0.4400000000000546.
                    Red = Math.Round(Red, 2)
                    .Item("REDO").Total = Red
                    .Item("TOTA").Total = Total
                    ' DEDU changes by the same amount TOTA lost: positive when TOTA was rounded
                    ' down, negative when rounded up. A second call finds TOTA already whole, sets
                    ' REDO to 0 and leaves DEDU as adjusted by the first call.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    '=====================================================================
    'VARIABLES DE CONTROL DE APOYO A NOMINA
    '=====================================================================
    '=====================================================================
    '=====================================================================
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Days of year-end bonus come only from a captured value.
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Days for profit sharing come only from a captured value.
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    'DIAS FALTA INJUSTIFICADA (LEVANTADO POR RECURSOS HUMANOS)
    '=====================================================================
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vINCIDENCIAS As Integer = 0
                        ' A captured day count overrides the table lookup.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' The lookup runs only when PagoVigencia is "NO"; with any other
                            ' setting neither Cap1 nor Total is written and both keep their
                            ' earlier values.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim vFILTRO As String
                                Dim vFECHA_INICIAL As Date, vFECHA_FINAL As Date
                                ' "A" selects the absence cut-off window of the period; any other
                                ' value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    vFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                    vFECHA_FINAL = mPERIODO.FechaCorteFinal
                                Else
                                    vFECHA_INICIAL = mPERIODO.FechaInicial
                                    vFECHA_FINAL = mPERIODO.FechaFinal
                                End If
                                ' If the worker's last movement date falls inside the window,
                                ' counting starts there. Example: window 01/03 to 15/03 and last
                                ' movement 10/03 count only 10/03 to 15/03.
                                If mTRABAJADOR.FechaUltimoMov >= vFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= vFECHA_FINAL Then
                                    vFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Filter on worker key, an inclusive date range on both ends and
                                ' absence type 'F'; dates are written into the filter as
                                ' dd/MM/yyyy text.
                                vFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row counts as one day, so two rows for the same
                                ' date count as two.
                                vINCIDENCIAS = gdtFALTAS.Select(vFILTRO).Length
                                ' Payroll type "1" is capped at 6 days. Example: 8 matching rows
                                ' become 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vINCIDENCIAS > 6 Then vINCIDENCIAS = 6
                                ' Cap1 is also set, so later routines that read Cap1 see the
                                ' computed count.
                                mCONCEPTOS.Item("DIASF").Cap1 = vINCIDENCIAS
                                mCONCEPTOS.Item("DIASF").Total = vINCIDENCIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    '=====================================================================
    'DIAS PERMISO DE PATERNIDAD
    '=====================================================================
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vINCIDENCIAS As Integer = 0
                        ' A captured day count overrides the table lookup.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' Unlike the fault and disability routines, this lookup is not gated
                            ' by PagoVigencia, so it runs whenever the concept is not captured.
                            Dim vFILTRO As String
                            Dim vFECHA_INICIAL As Date, vFECHA_FINAL As Date
                            ' Uses the absence cut-off setting, the same one used by the fault
                            ' count.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                vFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                vFECHA_FINAL = mPERIODO.FechaCorteFinal
                            Else
                                vFECHA_INICIAL = mPERIODO.FechaInicial
                                vFECHA_FINAL = mPERIODO.FechaFinal
                            End If
                            ' A last movement inside the window moves the start forward to that
                            ' date.
                            If mTRABAJADOR.FechaUltimoMov >= vFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= vFECHA_FINAL Then
                                vFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                            End If
                            vFILTRO = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFECHA_INICIAL, "dd/MM/yyyy") & "' and fha194<='" & Format(vFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' Counts rows of type 'PP' in the absence table, with no upper cap on
                            ' the number of days.
                            vINCIDENCIAS = gdtAUSENTISMOSc.Select(vFILTRO).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = vINCIDENCIAS
                            mCONCEPTOS.Item("DPXP").Total = vINCIDENCIAS
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    '=====================================================================
    'DIAS DE INCAPACIDAD POR ENFERMEDAD TRABAJO
    '=====================================================================
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vINCIDENCIAS As Integer = 0
                        ' A captured day count overrides the table lookup.
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim vFILTRO As String
                                Dim vFECHA_INICIAL As Date, vFECHA_FINAL As Date
                                ' Disabilities use their own cut-off setting,
                                ' TipoCorteIncapacidades, which is independent of the absence
                                ' setting.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                    vFECHA_FINAL = mPERIODO.FechaCorteFinal
                                Else
                                    vFECHA_INICIAL = mPERIODO.FechaInicial
                                    vFECHA_FINAL = mPERIODO.FechaFinal
                                End If
                                ' A last movement inside the window moves its start to that date,
                                ' so earlier disability days are not counted.
                                If mTRABAJADOR.FechaUltimoMov >= vFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= vFECHA_FINAL Then
                                    vFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Columns differ from the absence filters: CLAVE_TRABAJADOR and
                                ' FECHA, type 'I' with classification 'E'.
                                vFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                vINCIDENCIAS = gdtINCAPACIDADES.Select(vFILTRO).Length
                                ' A period category starting with "S" caps the count at 6 days.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And vINCIDENCIAS > 6 Then vINCIDENCIAS = 6
                                ' A category starting with "Q" caps at 15 only for workers with
                                ' CategoriaFactor "C" when PagoConfianza is set. Example: 18 rows
                                ' give 15 in that case and stay 18 otherwise.
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vINCIDENCIAS > 15 Then vINCIDENCIAS = 15
                                ' The count is written to both Cap1 and Total.
                                mCONCEPTOS.Item("DINCAP").Cap1 = vINCIDENCIAS
                                mCONCEPTOS.Item("DINCAP").Total = vINCIDENCIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    '=====================================================================
    'DIAS DE INCAPACIDAD POR MATERNIDAD
    '=====================================================================
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vINCIDENCIAS As Integer = 0
                        ' A captured day count overrides the table lookup.
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim vFILTRO As String
                                Dim vFECHA_INICIAL As Date, vFECHA_FINAL As Date
                                ' Shares the disability cut-off setting with the illness count.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    vFECHA_INICIAL = mPERIODO.FechaCorteInicial
                                    vFECHA_FINAL = mPERIODO.FechaCorteFinal
                                Else
                                    vFECHA_INICIAL = mPERIODO.FechaInicial
                                    vFECHA_FINAL = mPERIODO.FechaFinal
                                End If
                                ' A last movement inside the window moves its start to that date.
                                If mTRABAJADOR.FechaUltimoMov >= vFECHA_INICIAL And mTRABAJADOR.FechaUltimoMov <= vFECHA_FINAL Then
                                    vFECHA_INICIAL = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Same filter as the illness count except for classification 'M'.
                                vFILTRO = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(vFECHA_INICIAL, "dd/MM/yyyy") & "' and FECHA<='" & Format(vFECHA_FINAL, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                vINCIDENCIAS = gdtINCAPACIDADES.Select(vFILTRO).Length
                                ' Caps match the illness count: 6 days for "S" periods, and 15
                                ' days for "Q" periods when the worker is CategoriaFactor "C" and
                                ' PagoConfianza is set.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And vINCIDENCIAS > 6 Then vINCIDENCIAS = 6
                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And vINCIDENCIAS > 15 Then vINCIDENCIAS = 15
                                mCONCEPTOS.Item("DIASM").Cap1 = vINCIDENCIAS
                                mCONCEPTOS.Item("DIASM").Total = vINCIDENCIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Reports the error and continues; the concept keeps whatever was written before the
            ' failure.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
