' Computes payroll deduction amounts and day counts for one worker and one period by writing
' Total, and sometimes Cap1, on entries of the shared concepts collection, looked up by concept
' code. Most deductions copy a captured amount into Total. A few derive it from the worker's daily
' salary, company and worker type. The overdraft deduction fetches its amount through
' CLS_CONCEPTO, and the cash-rounding step adjusts TOTA and DEDU after they already hold values.
' The day counters count matching rows in shared MOD_TABLAS tables over a date window chosen by
' gPARAMS02 settings and the period, then cap the count by payroll or period type; every method
' catches its own exceptions and shows them in a message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

    '***************************************************************************************************************************************
    '77  • Cuota Sindical (para músicos) 
    '****************************************************************************************************************
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Musicians' union fee for concept 77: a captured amount wins, otherwise the fee depends
        ' on worker type and company. Results travel only through the concepts collection, not
        ' through the return value. d_77_HrsNoLaboradas_ below also writes concept "77", so
        ' whichever of the two runs last decides its Total.
        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    ' When captured, Cap1 is taken as the final amount and none of the rules below
                    ' are tried.
                    If mCONCEPTOS("77").Capturado Then
                        mCONCEPTOS("77").Total = mCONCEPTOS("77").Cap1
                    Else
                        ' Only worker types whose first two characters are "SM" get a computed
                        ' fee; for any other type Total keeps whatever it held before this call.
                        If (Mid(.TipoTrabajador.Trim(), 1, 2) = "SM") Then
                            If ((.ClaveCompania.Trim() = "001") Or (.ClaveCompania.Trim() = "002")) Then
                                ' Five percent of the daily salary times the days in DNOM, so DNOM
                                ' must already be computed. Example: SueldoDiario 500 and DNOM 7
                                ' give 500 * 0.05 * 7 = 175.
                                mCONCEPTOS("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS("DNOM").Total 'Sueldo diario
                            End If
                            ' Company "004" gets a flat 284 regardless of salary or days; a
                            ' company other than "001", "002" or "004" gets no computed fee and
                            ' its prior Total stays.
                            If (.ClaveCompania.Trim() = "004") Then
                                mCONCEPTOS("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As System.Exception
            ' The exception is shown and swallowed, so the method returns normally and the caller
            ' keeps going with whatever values were already written.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)

        End Try
    End Function
    '78  • Estacionamiento EVENTUALES 
    '******************************************************************************************************************************************
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Captured pass-through: when concept 78 is captured its Total becomes Cap1; otherwise
        ' Total is not touched and keeps its earlier value. The methods below for 78A through 87
        ' and 69 follow the same rule, each for its own code only.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function
    '78A  • Pago boletos avión EVENTUALES 
    '******************************************************************************************************************************************
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function
    '79  • Aguinaldo sindicato EVENTUALES 
    '******************************************************************************************************************************************
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    '80  • Ayuda pro familiar EVENTUALES 
    '******************************************************************************************************************************************
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function
    '81  • Multa Sindical EVENTUALES 
    '******************************************************************************************************************************************
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '82  • Gastos Médicos Menores 
    '******************************************************************************************************************************************
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function
    '83  • Gastos Médicos Mayores 
    '******************************************************************************************************************************************
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    '84  • Duplicado gafete
    '******************************************************************************************************************************************
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    '84A  • Lite support
    '******************************************************************************************************************************************
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    'NOTAS CONSUMO (VALES)
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Consumption notes use code "69" and, like the other pass-throughs, compute
                ' nothing when not captured.
                If mCONCEPTOS("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function


    '73  • Cuota de EMME (para músicos) 
    '******************************************************************************************************************************************
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Same captured pass-through as above, written as a block If; Cap2 is ignored.
                If mCONCEPTOS("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If

            End With
        Catch ex As System.Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function


    '77  • Horas no laboradas EVENTUALES 
    '******************************************************************************************************************************************
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Hours-not-worked deduction for concept 77, driven by two captured fields: Cap1 as hours
        ' and Cap2 as a direct amount.
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    ' Resetting first means that without capture, or with both Cap1 and Cap2 at
                    ' zero, the deduction ends at 0 instead of a leftover value; it also
                    ' overwrites any fee d_77_CUOTA_SINDICAL_MUSICOS_ stored earlier.
                    mCONCEPTOS("77").Total = 0

                    If mCONCEPTOS("77").Capturado Then
                        ' Daily salary divided by 8 gives an hourly rate. Example: SueldoDiario
                        ' 400 and Cap1 3 give 400 / 8 * 3 = 150.
                        If mCONCEPTOS("77").Cap1 <> 0 Then mCONCEPTOS("77").Total = .SueldoDiario / 8 * mCONCEPTOS("77").Cap1
                        ' A nonzero Cap2 is checked second, so it overrides the hours result: with
                        ' Cap1 3 and Cap2 200, Total is 200.
                        If mCONCEPTOS("77").Cap2 <> 0 Then mCONCEPTOS("77").Total = mCONCEPTOS("77").Cap2
                    End If
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    '85  • Reposicion de tarjeta de vales 
    '******************************************************************************************************************************************
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function


    '86  • Reposición de tarjeta de nómina 
    '******************************************************************************************************************************************
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    '87  • Fondo fijo 
    '******************************************************************************************************************************************
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function

    '90  • Descuento de anticipo de nÓmina CINEMA 
    '******************************************************************************************************************************************
    ' Descuento Anticipo de Nómina
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Codes "90" and "91" carry the same description but are separate concepts, each
                ' copied only from its own capture.
                If mCONCEPTOS("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '91  • Descuento de anticipo de nÓmina CS 
    '******************************************************************************************************************************************
    ' Descuento Anticipo de Nómina
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Copied only when captured, like "90", with no link between the two codes.
                If mCONCEPTOS("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '99  • Descuento por sobregiro de vales 
    '******************************************************************************************************************************************
    ' Descuentos por Sobregiros
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The overdraft amount is fetched on every call, regardless of Capturado,
                        ' and written to both Cap1 and Total, so any captured value is replaced.
                        ' Inside the innermost With, .SecuenciaActual and .Clave belong to the
                        ' period, while the worker key is named explicitly and trimmed.
                        mCONCEPTOS("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave) : mCONCEPTOS("99").Total = mCONCEPTOS("99").Cap1
                    End With
                End With
            End With

        Catch ex As System.Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    'Redondeo en nomina
    '**********************************************************************************************************
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' TOTA rounded to whole units.
        Dim lTOTA As Double
        ' The part of TOTA removed by rounding, signed.
        Dim lresiduo As Double

        Try
            With mCONCEPTOS
                ' Rounding applies only to cash payments; trimming and upper-casing make "efectivo
                ' " match too. For any other payment type, REDO, TOTA and DEDU are left as they
                ' are.
                If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                    ' Math.Round with no mode sends exact halves to the even integer, so 1234.5
                    ' becomes 1234 and 1235.5 becomes 1236.
                    lTOTA = Math.Round(.Item("TOTA").Total, 0)
                    lresiduo = .Item("TOTA").Total - lTOTA
                    ' Rounding the difference to two decimals removes floating-point noise. For
                    ' example, 1234.56 - 1235 is about -0.44000000000005 and becomes -0.44.
                    lresiduo = Math.Round(lresiduo, 2)
                    ' REDO can be negative: TOTA 1234.56 gives REDO -0.44, while TOTA 1234.40
                    ' gives REDO 0.40.
                    .Item("REDO").Total = lresiduo
                    .Item("TOTA").Total = lTOTA
                    ' DEDU moves by the same signed residue that was cut from TOTA: in the 1234.40
                    ' case TOTA drops 0.40 and DEDU grows 0.40. REDO must be assigned before this
                    ' line reads it, and TOTA and DEDU must already be computed when this method
                    ' runs. A second run finds a whole TOTA and adds 0.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************************************************************
    '*********************************************** CÁLCULO DE CANTIDADES  *****************************************************************
    '****************************************************************************************************************************************

    '****************************************************************************************************************************************
    ' DAGU 1 aguinaldo
    '****************************************************************************************************************************************
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Bonus days come only from capture; when DAGU is not captured its Total keeps its
        ' previous value, since nothing is computed here.
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    'DPTU PTU
    '****************************************************************************************************************************************
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' PTU days follow the same capture-only rule as DAGU.
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function


    '****************************************************************************************************************************************
    'DIASF  Dias Falta Injustificada
    '****************************************************************************************************************************************
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unjustified absence days for DIASF, counted from rows of gdtFALTAS inside a date window
        ' built from the period.
        Try
            Dim lFiltro As String
            With mTRABAJADOR
                Dim FechaBusquedainicial As Date : Dim FechaBusquedaFinal As Date
                Dim rows() As DataRow
                Dim lDiasf As Integer = 0

                With mCONCEPTOS
                    With mPERIODO
                        ' Capture has priority. When DIASF is not captured and PagoVigencia is
                        ' anything other than "NO", nothing is written and DIASF keeps its
                        ' previous Cap1 and Total.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            ' "A" selects the period's cut-off dates and any other value selects
                            ' its start and end dates; the dotted names resolve on mPERIODO
                            ' because it is the innermost With.
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaBusquedainicial = .FechaCorteInicial : FechaBusquedaFinal = .FechaCorteFinal
                            Else
                                FechaBusquedainicial = .FechaInicial : FechaBusquedaFinal = .FechaFinal
                            End If

                            ' If the worker's last movement falls inside the window, the window
                            ' start moves up to it, so earlier absences are not counted. Example:
                            ' a window from 01/03 to 07/03 with a last movement on 04/03 searches
                            ' 04/03 to 07/03; a movement outside the window leaves the window as
                            ' it was.
                            If mTRABAJADOR.FechaUltimoMov >= FechaBusquedainicial And mTRABAJADOR.FechaUltimoMov <= FechaBusquedaFinal Then FechaBusquedainicial = mTRABAJADOR.FechaUltimoMov

                            ' Single quotes in the worker key are doubled so the key stays one
                            ' literal in the DataTable filter expression; dates are written as
                            ' dd/MM/yyyy text and only rows of type 'F' are kept.
                            lFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(FechaBusquedainicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaBusquedaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                            rows = MOD_TABLAS.gdtFALTAS.Select(lFiltro)
                            ' Each matching row counts as one day, so two rows with the same date
                            ' count twice and no rows give 0.
                            lDiasf = rows.Length
                            ' Payroll type "1" is capped at 6 days: 8 matching rows give 6, while
                            ' other payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "1" And lDiasf > 6 Then lDiasf = 6

                            ' Both Cap1 and Total get the count, so later reads of either field
                            ' see the computed value.
                            mCONCEPTOS.Item("DIASF").Cap1 = lDiasf
                            mCONCEPTOS.Item("DIASF").Total = lDiasf

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    'DPXP            VIA ORIGINAL PARA ESQUEMAS DE 5ª DIAS LABORALES A LA SEMANA   
    '****************************************************************************************************************************************
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Paternity leave days for DPXP use the same window and filter logic as DIASF, but read
        ' gdtAUSENTISMOSc rows of type 'PP'. There is no PagoVigencia gate, so the count is
        ' rebuilt whenever DPXP is not captured.
        Try
            Dim lFiltro As String
            With mTRABAJADOR
                Dim FechaBusquedainicial As Date : Dim FechaBusquedaFinal As Date
                Dim rows() As DataRow
                Dim lDiasPxP As Integer = 0

                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' Paternity leave shares the absence cut setting, TipoCorteAusentismo,
                            ' with DIASF.
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaBusquedainicial = .FechaCorteInicial : FechaBusquedaFinal = .FechaCorteFinal
                            Else
                                FechaBusquedainicial = .FechaInicial : FechaBusquedaFinal = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaBusquedainicial And mTRABAJADOR.FechaUltimoMov <= FechaBusquedaFinal Then FechaBusquedainicial = mTRABAJADOR.FechaUltimoMov

                            lFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (fha194>='" & Format(FechaBusquedainicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaBusquedaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            rows = MOD_TABLAS.gdtAUSENTISMOSc.Select(lFiltro)
                            ' No cap is applied here: 9 matching rows give 9 days whatever the
                            ' payroll type.
                            lDiasPxP = rows.Length

                            mCONCEPTOS.Item("DPXP").Cap1 = lDiasPxP
                            mCONCEPTOS.Item("DPXP").Total = lDiasPxP
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    '****************************************************************************************************************************************
    'DINCAP  Dias Incapacidad que no fueron laborados por Enfermedad general
    '****************************************************************************************************************************************
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Incapacity days for general illness in DINCAP, counted from gdtINCAPACIDADES rows of
        ' type 'I' and classification 'E', with caps that depend on the period category.
        Try
            Dim lFiltro As String
            With mTRABAJADOR
                Dim FechaBusquedainicial As Date : Dim FechaBusquedaFinal As Date
                Dim rows() As DataRow
                Dim lDiasI As Integer = 0

                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            ' Incapacities have their own cut setting, TipoCorteIncapacidades,
                            ' independent of the one used for absences.
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaBusquedainicial = .FechaCorteInicial : FechaBusquedaFinal = .FechaCorteFinal
                            Else
                                FechaBusquedainicial = .FechaInicial : FechaBusquedaFinal = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= FechaBusquedainicial And mTRABAJADOR.FechaUltimoMov <= FechaBusquedaFinal Then FechaBusquedainicial = mTRABAJADOR.FechaUltimoMov

                            ' This table uses CLAVE_TRABAJADOR and FECHA where the absence tables
                            ' use cve146 and fha194; the quoting and date format are the same.
                            lFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(FechaBusquedainicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaBusquedaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            rows = MOD_TABLAS.gdtINCAPACIDADES.Select(lFiltro)

                            lDiasI = rows.Length

                            ' A period category starting with "S" caps the count at 6: 10 matching
                            ' rows give 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And lDiasI > 6 Then lDiasI = 6 'Independientemente de que duren 10, 12 o 14 dias completos, solo se pagan 6 
                            ' The cap of 15 needs all three conditions: a category starting with
                            ' "Q", a worker CategoriaFactor of "C", and PagoConfianza set.
                            ' Seventeen rows then give 15, while the same 17 rows for any other
                            ' CategoriaFactor stay 17.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza And lDiasI > 15 Then lDiasI = 15 'Independientemente de que duren 15, 16 o 17 dias completos, solo se pagan 15

                            ' Both Cap1 and Total get the capped count.
                            mCONCEPTOS.Item("DINCAP").Cap1 = lDiasI
                            mCONCEPTOS.Item("DINCAP").Total = lDiasI
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function


    '****************************************************************************************************************************************
    'DIASM  Dias Incapacidad que no fueron laborados por Maternidad
    '****************************************************************************************************************************************
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Maternity incapacity days for DIASM work the same way as DINCAP, with the same window
        ' and caps, but filter on classification 'M'.
        Try
            Dim lFiltro As String
            With mTRABAJADOR
                Dim FechaBusquedainicial As Date : Dim FechaBusquedaFinal As Date
                Dim rows() As DataRow
                Dim lDiasI As Integer = 0

                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteIncapacidades = "A" Then
                                FechaBusquedainicial = .FechaCorteInicial : FechaBusquedaFinal = .FechaCorteFinal
                            Else
                                FechaBusquedainicial = .FechaInicial : FechaBusquedaFinal = .FechaFinal
                            End If

                            ' The window start moves to the worker's last movement when that date
                            ' lies inside the window, as in the other counters.
                            If mTRABAJADOR.FechaUltimoMov >= FechaBusquedainicial And mTRABAJADOR.FechaUltimoMov <= FechaBusquedaFinal Then FechaBusquedainicial = mTRABAJADOR.FechaUltimoMov

                            lFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') and (FECHA>='" & Format(FechaBusquedainicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaBusquedaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            rows = MOD_TABLAS.gdtINCAPACIDADES.Select(lFiltro)

                            lDiasI = rows.Length
                            ' The same caps as DINCAP: 6 for an "S" category, and 15 only for "Q"
                            ' with CategoriaFactor "C" and PagoConfianza set.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And lDiasI > 6 Then lDiasI = 6 'Independientemente de que duren 10, 12 o 14 dias completos, solo se pagan 6 
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza And lDiasI > 15 Then lDiasI = 15 'Independientemente de que duren 15, 16 o 17 dias completos, solo se pagan 15

                            mCONCEPTOS.Item("DIASM").Cap1 = lDiasI
                            mCONCEPTOS.Item("DIASM").Total = lDiasI

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
