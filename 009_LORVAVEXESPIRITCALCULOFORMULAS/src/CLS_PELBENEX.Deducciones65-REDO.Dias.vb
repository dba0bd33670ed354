' Holds the per-worker payroll formulas for a run of deduction concepts and for day-count
' concepts. Each formula reads and writes entries of the shared concept collection, which is keyed
' by concept code. Most deductions copy a captured amount into Total, while some derive it from
' the worker's daily wage, a lookup, the annual accumulation or the period's bimester position.
' The day counters count rows in global absence or disability tables that fall in a date window
' for the worker. Several formulas read totals that other formulas must already have set, such as
' "56", "TOTA" and "DEDU".
Option Strict Off
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_FONACOT
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_INFONAVIT
Imports LORVAVEX.ESPIRIT.MOD_DEDUCCIONES
Imports LORVAVEX.ESPIRIT.MOD_CONCILIA
Imports LORVAVEX.ESPIRIT.MOD_DIASDESCANSO
Imports LORVAVEX.ESPIRIT.MOD_DIASTRABAJADOS


Imports System.Math

Imports LORVAVEX.ESPIRIT


Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Total takes the first nonzero capture, checked in the order Cap1, Cap2, Cap3. For example,
    ''' Cap1=0, Cap2=150 and Cap3=80 give 150. When all three are zero, Total is not assigned and
    ''' keeps whatever value it had before this call.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '------------------- 65
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            ' Each formula here catches any exception and only shows a message box. Totals already
            ' assigned before the failure stay as they are, and the calculation goes on with the
            ' next formula.
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is set from Cap1 only when the concept is marked as captured. Otherwise Total is left
    ''' untouched, and the saldos collection passed in is not read.
    ''' </summary>
    Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 days times the worker's daily wage, plus a fixed Cap2 amount. This runs
    ''' whether or not the concept is captured. For example, Cap1=2, SueldoDiario=300 and Cap2=50
    ''' give 650.
    ''' </summary>
    Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as "65A": Cap1 is copied only when the concept is captured, and Total is left
    ''' alone otherwise.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is copied into Total unconditionally, so an uncaptured concept gets whatever Cap1
    ''' holds.
    ''' </summary>
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' 65F-REPOSICION DE TARJETA
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is assigned only when concept "56" already has a nonzero Total, so "56" must be
    ''' calculated before this formula runs. A captured amount takes precedence. Otherwise the
    ''' amount is whatever is needed to bring the bimester's accumulation up to the configured
    ''' policy amount.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'Calculo de Seguro Vivienda
        Try
            ' Inside the nested With blocks, leading-dot members resolve to mCONCEPTOS (and later
            ' to mANUALES). Period flags are therefore read through mPERIODO explicitly.
            With mPERIODO
                With mCONCEPTOS
                    ' A zero Total on "56" forces this concept to zero in the Else branch,
                    ' regardless of any capture.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado Then
                            ' Uses the first nonzero of Cap1, Cap2 and Cap3. If all three are
                            ' zero, the final Else assigns Cap1, which is then zero.
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Leading-dot members now refer to the annual collection, which
                            ' supplies AcumuladoBimestral. Results are still written to mCONCEPTOS
                            ' explicitly.
                            With mANUALES

                                ' Charging continues only while the amount accumulated in the
                                ' bimester is below the policy amount. Once it is reached or
                                ' passed, the charge is zero.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' At the bimester's end, only the remaining difference is
                                    ' charged. For example, a policy of 100 with 30 accumulated
                                    ' charges 70.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        ' At the bimester's start, the full policy amount is
                                        ' charged and the accumulation is ignored.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        ' In any other period, the same difference is charged as
                                        ' at the bimester's end.
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    End If
                                Else
                                    ' The accumulation already covers the policy, so nothing more
                                    ' is deducted.
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End With
                        End If
                    Else
                        ' Forced to zero when "56" has no Total, even if a capture exists.
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is copied into Total unconditionally. "67B", "69", "85" and "86" below follow the same
    ''' rule.
    ''' </summary>
    Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67A").Total = .Item("67A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function

    Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67B").Total = .Item("67B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total mirrors Cap1 directly, with no capture check.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is overwritten on every run with the value looked up by worker key, current sequence
    ''' and period key. Any value typed into Cap1 is therefore replaced before it is copied to
    ''' Total.
    ''' </summary>
    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '                SobreGiro 
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to workers whose payment type, trimmed and upper-cased, is "EFECTIVO". It
    ''' rounds the net total to whole units and moves the cents into "REDO". It must run after
    ''' "TOTA" and "DEDU" have their final values, and running it twice would apply the rounding
    ''' again.
    ''' </summary>
    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Redondeo En Pagos de nominas con efectivo
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round without a MidpointRounding argument uses round-half-to-even. So
                    ' 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    Dim mTotaRedondeo As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference can be negative or positive. For example, TOTA 1234.56 rounds
                    ' to 1235, giving -0.44. TOTA 1234.40 rounds to 1234, giving 0.40.
                    Dim mRedondeo As Double = .Item("TOTA").Total - mTotaRedondeo
                    ' Rounding to two decimals removes binary floating-point residue from the
                    ' subtraction.
                    mRedondeo = Math.Round(mRedondeo, 2)
                    .Item("REDO").Total = mRedondeo
                    .Item("TOTA").Total = mTotaRedondeo
                    ' The cents removed from TOTA are added to the deductions total. A rounding up
                    ' (negative REDO) lowers DEDU by the same amount. In the 1234.56 example, DEDU
                    ' drops by 0.44.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The day count comes only from capture. When the concept is not captured, Total is not
    ''' assigned. "DPTU" below behaves the same way.
    ''' </summary>
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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


    ''' <summary>
    ''' Counts unjustified-absence days for the worker within the period window. The count goes into
    ''' both Cap1 and Total, so later formulas can read either one.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        ' A captured value wins and is copied without any cap. Only the computed
                        ' count goes through the category limit below.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' Counting happens only when PagoVigencia is exactly "NO". For any
                            ' other value, neither Cap1 nor Total is touched.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mLinea As String
                                Dim mFechaInicial As Date
                                Dim mFechaFinal As Date
                                ' When TipoCorteAusentismo is "A", the period's cutoff dates are
                                ' used as the window; for any other value, the period's own start
                                ' and end dates are used.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial

                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If
                                ' If the worker's last movement date falls inside the window,
                                ' counting starts on that date. For example, a window of the 1st
                                ' to the 15th with a movement on the 10th counts from the 10th to
                                ' the 15th. Both bounds are inclusive.
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter matches the worker key, absence type "F" and dates
                                ' between the two bounds. The bounds are written into the
                                ' expression as dd/MM/yyyy text.
                                mLinea = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' Each matching row counts as one day, so two rows with the same
                                ' date are counted twice.
                                mDIAS = gdtFALTAS.Select(mLinea).Length
                                ' Workers whose category starts with "S" are limited to 6 days.
                                ' For example, 8 matching rows yield 6, while 5 rows stay 5.
                                If Mid(.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6
                                mCONCEPTOS.Item("DIASF").Cap1 = mDIAS
                                mCONCEPTOS.Item("DIASF").Total = mDIAS

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same window and capture rules as "DIASF", but matches type "U" rows in the faltas
    ''' table. No category cap is applied to this count.
    ''' </summary>
    Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASU").Capturado Then
                            mCONCEPTOS.Item("DIASU").Total = mCONCEPTOS.Item("DIASU").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mLinea As String
                                Dim mFechaInicial As Date
                                Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial

                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                mLinea = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='U')"

                                mDIAS = gdtFALTAS.Select(mLinea).Length
                                mCONCEPTOS.Item("DIASU").Cap1 = mDIAS
                                mCONCEPTOS.Item("DIASU").Total = mDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASU_DiasPermisoSinGoceApoyo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same flow as "DIASU", but counts type "Z" rows in the ausentismos table rather than
    ''' the faltas table.
    ''' </summary>
    Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTA FUNCION CALCULA EL NUMERO DE DIAS CON GOCE POR PERMISOS DE CONTINGENCIA 
        'CONTEMPLADO EL PAGO POR TOTAL DE LA VIGENCIA
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASZ").Capturado Then
                            mCONCEPTOS.Item("DIASZ").Total = mCONCEPTOS.Item("DIASZ").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mLinea As String
                                Dim mFechaInicial As Date
                                Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial

                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                mLinea = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='Z')"

                                ' The count comes from gdtAUSENTISMOSc, which also serves "DPXP",
                                ' so both rely on that table's column names.
                                mDIAS = gdtAUSENTISMOSc.Select(mLinea).Length
                                mCONCEPTOS.Item("DIASZ").Cap1 = mDIAS
                                mCONCEPTOS.Item("DIASZ").Total = mDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASZ_DiasPermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike the other day counters, this one has no PagoVigencia check. Without a capture, it
    ''' always recounts type "PP" rows from the ausentismos table.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ESTA FUNCION CALCULA EL NUMERO DE DIAS DE PERMISO POR PATERNIDAD 
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim mLinea As String
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial

                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' The window shift applies here too: a last movement inside the window
                            ' becomes the start date.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            mLinea = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            mDIAS = gdtAUSENTISMOSc.Select(mLinea).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DPXP").Total = mDIAS

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts type "J" rows in the faltas table, using the same window, the same PagoVigencia gate
    ''' and the same 6-day limit for "S" categories as "DIASF".
    ''' </summary>
    Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASJ").Capturado Then
                            mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mLinea As String
                                Dim mFechaInicial As Date
                                Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicial = .FechaCorteInicial

                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                mLinea = "(cve146='" & mTRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='J')"

                                mDIAS = gdtFALTAS.Select(mLinea).Length
                                If Mid(.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6
                                mCONCEPTOS.Item("DIASJ").Cap1 = mDIAS
                                mCONCEPTOS.Item("DIASJ").Total = mDIAS

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts disability days from the incapacidades table. It uses its own cutoff setting and
    ''' different column names from the absence formulas.
    ''' </summary>
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mLinea As String

                                Dim mFechaInicial As Date
                                Dim mFechaFinal As Date
                                ' The window here is chosen by TipoCorteIncapacidades rather than
                                ' TipoCorteAusentismo. Disabilities and absences can therefore use
                                ' different cutoffs in the same period.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaInicial = .FechaCorteInicial

                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Rows must have tipo "I" and clasificacion "E". The worker and
                                ' date columns are CLAVE_TRABAJADOR and FECHA, not the names used
                                ' in the faltas table.
                                mLinea = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                                mDIAS = gdtINCAPACIDADES.Select(mLinea).Length
                                ' The category is trimmed before its first character is tested, so
                                ' leading spaces do not prevent the 6-day limit here.
                                If Mid(.Categoria.Trim(), 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6
                                mCONCEPTOS.Item("DINCAP").Cap1 = mDIAS
                                mCONCEPTOS.Item("DINCAP").Total = mDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors "DINCAP", but matches clasificacion "M". The category is tested without trimming, so
    ''' a value with leading spaces escapes the 6-day limit.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mLinea As String

                                'determina que tipo de corte usara vigencia o normal
                                Dim mFechaInicial As Date
                                Dim mFechaFinal As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaInicial = .FechaCorteInicial

                                    mFechaFinal = .FechaCorteFinal
                                Else
                                    mFechaInicial = .FechaInicial
                                    mFechaFinal = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                    mFechaInicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                mLinea = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                                mDIAS = gdtINCAPACIDADES.Select(mLinea).Length
                                ' This applies the same 6-day limit as "DINCAP" to categories
                                ' starting with "S", but tests the untrimmed category.
                                If Mid(.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6
                                mCONCEPTOS.Item("DIASM").Cap1 = mDIAS
                                mCONCEPTOS.Item("DIASM").Total = mDIAS
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
End Class
