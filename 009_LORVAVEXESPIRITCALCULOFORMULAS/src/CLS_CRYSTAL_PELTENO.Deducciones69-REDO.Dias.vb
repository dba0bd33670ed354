' Fills payroll deduction, benefit and day-count concepts for one worker and one period. It does
' this by writing the Cap1 and Total of entries in a concept collection keyed by code. Most
' methods share one rule: a captured concept takes its manual Cap1 as Total, and an uncaptured one
' is either left untouched or computed from worker fields, the global gPARAMS02 settings or row
' counts from global DataTables. Some methods read totals that other concepts must already hold
' ("DNOM" for the union fee, "TOTA" and "DEDU" for rounding), so the caller's order matters. Each
' method catches its own exceptions and shows them in a message box, so one failing concept leaves
' its value as it was and the run goes on.
#Region "Directivas"

Imports Minetra.Kernel.Extensions
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_TRABAJADOR_PERIODO
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_TABLAS

#End Region


Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO

#Region "Deducciones"

    ''' <summary>
    ''' Union fee. A captured value wins. Otherwise only worker types whose first two characters are
    ''' "SM" are charged. Companies "001" and "002" pay 5% of daily salary times the "DNOM" total,
    ''' so 400 × 0.05 × 15 = 300. Company "004" pays a flat 284. Any other company leaves Total as
    ''' it was. This writes the same "77" entry as d_77_HrsNoLaboradas_, so whichever of the two
    ''' runs last decides the value.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid returns whatever characters exist, so a one-character type simply
                        ' fails the "SM" comparison rather than raising an error.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then
                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then

                                ' "DNOM" must already hold its total when this runs; otherwise the
                                ' result uses whatever value that entry carries at the time.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If

                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only concept: when Capturado is false nothing is written, so Total keeps any value
    ''' set before this call. The same shape repeats for codes 78A through 84A, 69, 73, 85 to 91,
    ''' DAGU and DPTU.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78").Capturado Then .Item("78").Total = .Item("78").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " + ex.Message)
        End Try
    End Function

    Public Function d_78A_PAGO_BOLETOS_AVION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then .Item("78A").Total = .Item("78A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " + ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then .Item("79").Total = .Item("79").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " + ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then .Item("80").Total = .Item("80").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " + ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("81").Capturado Then .Item("81").Total = .Item("81").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " + ex.Message)
        End Try
    End Function

    Public Function d_82_GASTOS_MEDICOS_MENORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("82").Capturado Then .Item("82").Total = .Item("82").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " + ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("83").Capturado Then .Item("83").Total = .Item("83").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " + ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " + ex.Message)
        End Try
    End Function

    Public Function d_84A_LITE_SUPPORT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84A").Capturado Then .Item("84A").Total = .Item("84A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Listed among the deductions although its code is lower than its neighbours, so the order of
    ''' methods here does not follow the numeric codes.
    ''' </summary>
    Public Function d_69_NotasConsumo_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("69").Capturado Then .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "Prestaciones"

    ''' <summary>
    ''' Captured-only, like the deduction concepts above it, even though it sits in the benefits
    ''' region.
    ''' </summary>
    Public Function d_73_CuotaEMME_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("73").Capturado Then .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hours-not-worked charge written into concept "77". Total is reset to 0 first, so an
    ''' uncaptured concept ends at zero instead of keeping an earlier value. That reset also wipes
    ''' any union fee the other "77" method set before this one.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is a number of hours priced at daily salary over an 8-hour day. For
                        ' example, 400 / 8 × 3 = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then mCONCEPTOS.Item("77").Total = .SueldoDiario / 8 * mCONCEPTOS.Item("77").Cap1
                        ' A non-zero Cap2 is taken as a fixed amount and overrides the hours
                        ' calculation when both are filled in.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " + ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
        End Try
    End Function

    Public Function d_87_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("87").Capturado Then .Item("87").Total = .Item("87").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " + ex.Message)
        End Try
    End Function

    Public Function d_90_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("90").Capturado Then .Item("90").Total = .Item("90").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try
    End Function

    Public Function d_91_DESC_ANTICIPO_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("91").Capturado Then .Item("91").Total = .Item("91").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " + ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Overdraft concept. It ignores Capturado: Cap1 is always reloaded from GetSobreGiro using the
    ''' worker key and the period's current sequence and key. Any manual Cap1 is therefore replaced
    ''' before Total copies it.
    ''' </summary>
    Public Function d_99_SobreGiro_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash rounding. It applies only when the trimmed pay type equals "EFECTIVO" in any letter
    ''' case. The net total "TOTA" becomes a whole number, and the fraction removed or added is
    ''' stored in "REDO" and folded into "DEDU" so the figures still reconcile. It must run after
    ''' "TOTA" and "DEDU" hold their final values.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses round-half-to-even, so 1234.5 becomes 1234
                    ' while 1235.5 becomes 1236.
                    Dim Entero As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' Decimales can be negative. For TOTA 1234.56, Entero is 1235 and Decimales is
                    ' -0.44, so DEDU drops by 0.44. For TOTA 1234.40, Decimales is +0.40 and DEDU
                    ' rises by 0.40.
                    Dim Decimales As Double = .Item("TOTA").Total - Entero
                    ' The subtraction of two doubles can leave residue such as -0.43999…. Rounding
                    ' to two places keeps REDO at cent precision.
                    Decimales = Math.Round(Decimales, 2)
                    .Item("REDO").Total = Decimales
                    .Item("TOTA").Total = Entero
                    ' Calling this twice does not change DEDU again, because TOTA is already whole
                    ' the second time, so REDO is 0.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function

#Region "Consultas"

#Region "Públicas"

    ''' <summary>
    ''' Captured-only day count: when not captured, Total keeps whatever value it already had.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absence days. A captured value wins. Otherwise the count runs only when
    ''' gPARAMS02.PagoVigencia is "NO"; any other setting leaves the concept unchanged. Rows are
    ''' counted from gdtFALTAS inside a date window. Cap1 and Total both receive the count, so Cap1
    ''' holds a computed value even though the concept is not captured.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO _
                                          As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Amovs As Integer = 0
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FechaIni As Date
                                Dim FechaFin As Date
                                ' TipoCorteAusentismo "A" selects the period's cut-off dates; any
                                ' other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaIni = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, the
                                ' window starts there instead. For example, with a window of
                                ' 01/03–15/03 and a movement on 10/03, only 10/03–15/03 is
                                ' searched. A movement outside the window leaves it unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then FechaIni = mTRABAJADOR.FechaUltimoMov
                                ' DataTable.Select filter on worker key column cve146, date column
                                ' fha194 between the bounds formatted as dd/MM/yyyy, and type 'F'.
                                ' Each matching row counts as one day.
                                Filtro = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(FechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='F')"
                                Amovs = gdtFALTAS.Select(Filtro).Length
                                ' Workers whose payroll type key is "1" are capped at 6 days, so 8
                                ' matching rows give 6.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Amovs > 6 Then Amovs = 6
                                mCONCEPTOS.Item("DIASF").Cap1 = Amovs
                                mCONCEPTOS.Item("DIASF").Total = Amovs
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts paternity-leave days from gdtAUSENTISMOSc rows of type 'PP'. It uses the same window
    ''' rules as DIASF but, unlike it, does not check PagoVigencia and applies no cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO _
                             As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Amovs As Integer = 0
                    Dim Ch1 As String
                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim FechaIni As Date
                            Dim FechaFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaIni = .FechaCorteInicial
                                FechaFin = .FechaCorteFinal
                            Else
                                FechaIni = .FechaInicial
                                FechaFin = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then FechaIni = mTRABAJADOR.FechaUltimoMov
                            ' Same column names and date format as the DIASF filter; only the
                            ' table and the type code differ.
                            Ch1 = "(cve146='" + mTRABAJADOR.Clave.Trim + "') and (fha194>='" & Format(FechaIni, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            Amovs = gdtAUSENTISMOSc.Select(Ch1).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = Amovs
                            mCONCEPTOS.Item("DPXP").Total = Amovs
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts general-illness incapacity days from gdtINCAPACIDADES rows of type 'I' and
    ''' classification 'E'. It runs only when PagoVigencia is "NO", and it chooses the window with
    ''' TipoCorteIncapacidades rather than the absence setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO _
                                            As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Amovs As Integer = 0
                    With mPERIODO
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FechaIni As Date
                                Dim FechaFin As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaIni = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then FechaIni = mTRABAJADOR.FechaUltimoMov
                                ' This table uses the columns CLAVE_TRABAJADOR and FECHA, unlike
                                ' cve146 and fha194 in the absence tables.
                                Filtro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and (FECHA>='" & Format(FechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                Amovs = gdtINCAPACIDADES.Select(Filtro).Length
                                ' .Categoria binds to the innermost With block, which is mPERIODO,
                                ' not the worker. A category starting with "S" caps the count at
                                ' 6.
                                If Mid(.Categoria, 1, 1) = "S" And Amovs > 6 Then Amovs = 6
                                ' A category starting with "Q" is capped at 15 only when the
                                ' worker's CategoriaFactor is "C" and the PagoConfianza flag is
                                ' set. For example, 20 rows give 15, while 12 rows stay 12.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Amovs > 15 Then Amovs = 15
                                mCONCEPTOS.Item("DINCAP").Cap1 = Amovs
                                mCONCEPTOS.Item("DINCAP").Total = Amovs
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity incapacity days. It repeats the DINCAP logic, including the window choice, the
    ''' PagoVigencia gate and the 6 and 15 caps, but filters on classification 'M' and writes into
    ''' "DIASM".
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO _
                                           As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Amovs As Integer = 0
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Filtro As String
                                Dim FechaIni As Date
                                Dim FechaFin As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaIni = .FechaCorteInicial
                                    FechaFin = .FechaCorteFinal
                                Else
                                    FechaIni = .FechaInicial
                                    FechaFin = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= FechaIni And mTRABAJADOR.FechaUltimoMov <= FechaFin Then FechaIni = mTRABAJADOR.FechaUltimoMov
                                Filtro = "(CLAVE_TRABAJADOR='" + mTRABAJADOR.Clave.Trim + "') and (FECHA>='" & Format(FechaIni, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFin, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                Amovs = gdtINCAPACIDADES.Select(Filtro).Length
                                ' As in DINCAP, .Categoria here is read from mPERIODO because that
                                ' is the innermost With.
                                If Mid(.Categoria, 1, 1) = "S" And Amovs > 6 Then Amovs = 6
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And Amovs > 15 Then Amovs = 15
                                mCONCEPTOS.Item("DIASM").Cap1 = Amovs
                                mCONCEPTOS.Item("DIASM").Total = Amovs
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
