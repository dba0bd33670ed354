' Computes one worker's day counts and exemption amounts for a payroll period. Each method reads
' and writes entries of the concept collection, keyed by code. The counting methods turn matching
' rows of global tables into day totals. The aggregating methods combine those totals into
' absence, worked, payroll and seventh-day days, and then into social-welfare and exempt amounts.
' Flags in MOD_GLOBAL.gPARAMS02, chiefly PagoVigencia, choose the branches. Order matters because
' DAUS reads DIASR and DIASS, DVIG and DNOM read the counters, SEPD and DNOM read each other's
' results, and EXDED reads EXEN. Every method shows errors in a message box and continues.
Imports Minetra.App
Imports System.Windows.Forms

Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets DIASR from a manual capture when there is one. Otherwise, only when PagoVigencia is
    ''' "NO", it counts matching gdtFALTAS rows at one day per row. When the concept is not captured
    ''' and PagoVigencia is anything else, DIASR keeps whatever Cap1 and Total it already had. The
    ''' count goes to both Cap1 and Total, which c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina
    ''' later read.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasFaltas As Integer = 0
                        ' A captured concept keeps its manual Cap1 as the total, and the table
                        ' lookup is skipped entirely.
                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCondicion As String
                                Dim mFECHINI As Date
                                Dim mFECHFIN As Date
                                ' TipoCorteAusentismo "A" uses the period's cut-off dates as the
                                ' counting window; any other value uses its payment dates.
                                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHINI = .FechaCorteInicial
                                    mFECHFIN = .FechaCorteFinal
                                Else
                                    mFECHINI = .FechaInicial
                                    mFECHFIN = .FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, counting
                                ' starts on that date, so earlier absences are excluded. A
                                ' movement outside the window leaves the start unchanged. Example:
                                ' window 01/03 to 15/03 with last movement 08/03 counts 08/03 to
                                ' 15/03.
                                If mTRABAJADOR.FechaUltimoMov >= mFECHINI And mTRABAJADOR.FechaUltimoMov <= mFECHFIN Then
                                    mFECHINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The filter matches the trimmed worker key, the window dates as
                                ' quoted dd/MM/yyyy strings, and type "R". The other counters on
                                ' gdtFALTAS and gdtAUSENTISMOSc build the same filter and differ
                                ' only in the type letter and the table.
                                mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format(mFECHINI, "dd/MM/yyyy") & "' and " & _
                                             "fha194<='" & Format(mFECHFIN, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='R')"
                                ' Every matching row adds one day, so two rows on the same date
                                ' count as two days.
                                DiasFaltas = gdtFALTAS.Select(mCondicion).Length
                                ' For ClaveTipoNomina "1" the count is capped at 6, so 8 matching
                                ' rows become 6 while 5 stays 5. Other payroll types are not
                                ' capped.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                                    DiasFaltas = 6
                                End If
                                mCONCEPTOS.Item("DIASR").Cap1 = DiasFaltas
                                mCONCEPTOS.Item("DIASR").Total = DiasFaltas
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' The exception is shown and swallowed, so the run continues with DIASR as it stood
            ' before the failure.
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as c_DIASR_DiasRetardo. It counts gdtFALTAS rows of type "S" into both Cap1 and
    ''' Total of DIASS, with the same window rules and the cap of 6 for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCondicion As String
                                Dim mFECHINI As Date
                                Dim mFECHFIN As Date
                                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHINI = .FechaCorteInicial
                                    mFECHFIN = .FechaCorteFinal
                                Else
                                    mFECHINI = .FechaInicial
                                    mFECHFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFECHINI And mTRABAJADOR.FechaUltimoMov <= mFECHFIN Then
                                    mFECHINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format(mFECHINI, "dd/MM/yyyy") & "' and " & _
                                             "fha194<='" & Format(mFECHFIN, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='S')"
                                DiasFaltas = gdtFALTAS.Select(mCondicion).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And DiasFaltas > 6 Then
                                    DiasFaltas = 6
                                End If
                                mCONCEPTOS.Item("DIASS").Cap1 = DiasFaltas
                                mCONCEPTOS.Item("DIASS").Total = DiasFaltas
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, only when PagoVigencia is "NO". It
    ''' reads what the counting methods wrote, so they must run first for the sum to reflect this
    ''' period. With PagoVigencia "NO", c_DNOM_DiasDeNomina and c_SEPD_SeptimoDia later replace DAUS
    ''' Total with a wider eight-concept sum.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFECHINI As Date
                            Dim mFECHFIN As Date
                            If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHINI = .FechaCorteInicial
                                mFECHFIN = .FechaCorteFinal
                            Else
                                mFECHINI = .FechaInicial
                                mFECHFIN = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFECHINI And mTRABAJADOR.FechaUltimoMov <= mFECHFIN Then
                                mFECHINI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Cap1 and Total are summed independently. A concept whose Cap1 and
                            ' Total differ therefore contributes a different amount to each sum.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + _
                                                  mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1

                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + _
                                                  mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rows of type "PE" in the worker's own absence table within the payment dates and
    ''' writes the count to DPE Total. Unlike the other counters it has no capture check, ignores
    ''' the cut-off dates and the last movement date, and runs whatever PagoVigencia holds.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim numReg As Integer         ' NUMERO DE REGISTROS EN LA TABLA AUSENTISMOS DE LA CONSULTA
                        Dim data As Data.DataTable    ' TABLA DEL SELECT
                        Dim condicion As String       ' CONDOCION DEL SELECT
                        Dim dias As Integer = 0      ' DIAS DE PERMISO ESPECIAL

                        ' When GetAusentismos returns Nothing, dias stays 0 and DPE Total is still
                        ' set, to 0.
                        data = mTRABAJADOR.GetAusentismos
                        If data IsNot Nothing Then
                            ' Dates here are MM/dd/yyyy literals wrapped in # signs, which is the
                            ' DataTable expression syntax for date constants. The other counters
                            ' use quoted dd/MM/yyyy strings instead.
                            condicion = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaInicial, "MM/dd/yyyy") &
                                        "#) AND (fecha_ausentismo<=#" & Format(mPERIODO.FechaFinal, "MM/dd/yyyy") &
                                        "#) AND (tipo_ausentismo IN ('PE'))"
                            numReg = data.Select(condicion).Length() 'CUENTA LAS INCIDENCIAS
                            dias = numReg 'ES UN DIA POR CADA REGISTRO
                        End If

                        mCONCEPTOS.Item("DPE").Total = dias
                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of type "C" with the same capture check and window rules as
    ''' c_DIASR_DiasRetardo. There is no cap, and only Total is written, so Cap1 keeps its prior
    ''' value. c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina subtract this Total from worked days.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        Else
                            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCondicion As String
                                Dim mFECHINI As Date
                                Dim mFECHFIN As Date
                                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHINI = .FechaCorteInicial
                                    mFECHFIN = .FechaCorteFinal
                                Else
                                    mFECHINI = .FechaInicial
                                    mFECHFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFECHINI And mTRABAJADOR.FechaUltimoMov <= mFECHFIN Then
                                    mFECHINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format(mFECHINI, "dd/MM/yyyy") & "' and " & _
                                             "fha194<='" & Format(mFECHFIN, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='C')"
                                DiasFaltas = gdtAUSENTISMOSc.Select(mCondicion).Length
                                mCONCEPTOS.Item("DIASC").Total = DiasFaltas
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as c_DIASC_DiasPermisoConSueldo, for type "D" into DDESC Total and uncapped. No
    ''' other method in this file reads DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasFaltas As Integer = 0
                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        Else
                            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCondicion As String
                                Dim mFECHINI As Date
                                Dim mFECHFIN As Date
                                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHINI = .FechaCorteInicial
                                    mFECHFIN = .FechaCorteFinal
                                Else
                                    mFECHINI = .FechaInicial
                                    mFECHFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFECHINI And mTRABAJADOR.FechaUltimoMov <= mFECHFIN Then
                                    mFECHINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format(mFECHINI, "dd/MM/yyyy") & "' and " & _
                                             "fha194<='" & Format(mFECHFIN, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='D')"
                                DiasFaltas = gdtAUSENTISMOSc.Select(mCondicion).Length
                                mCONCEPTOS.Item("DDESC").Total = DiasFaltas
                            End If


                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for type "X", writing only DIASX Total and leaving Cap1 untouched.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim DiasFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASX").Capturado Then
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        Else
                            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCondicion As String
                                Dim mFECHINI As Date
                                Dim mFECHFIN As Date
                                If MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFECHINI = .FechaCorteInicial
                                    mFECHFIN = .FechaCorteFinal
                                Else
                                    mFECHINI = .FechaInicial
                                    mFECHFIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= mFECHINI And mTRABAJADOR.FechaUltimoMov <= mFECHFIN Then
                                    mFECHINI = mTRABAJADOR.FechaUltimoMov
                                End If
                                mCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                             "(fha194>='" & Format(mFECHINI, "dd/MM/yyyy") & "' and " & _
                                             "fha194<='" & Format(mFECHFIN, "dd/MM/yyyy") & "') and " & _
                                             "(tipo ='X')"
                                DiasFaltas = gdtAUSENTISMOSc.Select(mCondicion).Length
                                mCONCEPTOS.Item("DIASX").Total = DiasFaltas
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unless DVAC was captured by hand, counts the worker's gdtVACACIONES rows with
    ''' CLAVE_AUSENTISMO "V" as vacation days. It runs whatever PagoVigencia holds. Its window comes
    ''' from TipoCorteVacaciones rather than the absence setting.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO 'OBTENIENDO Y VALIDANDO PERIODOS DE PAGO
                        Dim condicion As String       'CONDICION PARA SELECCIONAR LAS VACACIONES
                        Dim dias As Integer = 0       'DIAS DE VACACIONES
                        Dim fecha1 As Date
                        Dim fecha2 As Date
                        If mCONCEPTOS.Item("DVAC").Capturado Then
                            mCONCEPTOS.Item("DVAC").Total = mCONCEPTOS.Item("DVAC").Cap1
                        Else 'SI LOS N DIAS VAC NO ESTA LLENADO MANUAL BUSCO EN LA TABLA VACACIONES
                            ' "A" selects the cut-off dates and any other value the payment dates.
                            ' The last movement date then trims the start exactly as in the
                            ' absence counters.
                            If MOD_GLOBAL.gPARAMS02.TipoCorteVacaciones = "A" Then  'PAGO POR CORTE
                                fecha1 = .FechaCorteInicial
                                fecha2 = .FechaCorteFinal
                            Else
                                fecha1 = .FechaInicial
                                fecha2 = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fecha1 And mTRABAJADOR.FechaUltimoMov <= fecha2 Then
                                fecha1 = mTRABAJADOR.FechaUltimoMov
                            End If
                            condicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                                        "(FECHA>='" & Format(fecha1, "dd/MM/yyyy") & "' and " &
                                        "FECHA<='" & Format(fecha2, "dd/MM/yyyy") & "') and " &
                                        "(CLAVE_AUSENTISMO ='V')"

                            dias = gdtVACACIONES.Select(condicion).Length
                            mCONCEPTOS.Item("DVAC").Total = dias   'DIAS DE VACACIONES DE CALCULO
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes DVIG as worked days minus vacation, paid-leave and DPXP days. It then forces 15 for
    ''' "Q" categories with heavy absence and applies a floor of zero. Example: DiasTrabajados 15,
    ''' DVAC 3, DIASC 1 and DPXP 0 give 11.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trabajador As CLS_TRABAJADORc
        Dim mDIASINCAP As Double = 0                'DIAS INCAPACIDAD
        Dim mDIAS As Double = 0          'DIAS DE AGUINALDO O VACACIONES
        Try
            trabajador = mTRABAJADOR
            Dim periodoN As CLS_PERIODO = mPERIODO
            Dim conceptosN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With trabajador
                With conceptosN
                    'VERSION 3/MARZO/2006
                    If .Item("DVIG").Capturado Then 'DIAS DE VIGENCIA
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        ' mDIAS is subtracted from worked days. mDIASINCAP only feeds the 15-day
                        ' test below and is never subtracted.
                        mDIAS = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                        mDIASINCAP = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total +
                                     .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DVIG").Total = trabajador.DiasTrabajados - mDIAS
                        ' With PagoVigencia "NO", a Categoria starting with "Q" and at least 15
                        ' absence days, DVIG becomes exactly 15 whatever the subtraction gave. For
                        ' example, 16 absence days with the 11 above still yields 15.
                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(periodoN.Categoria, 1, 1) = "Q" And mDIASINCAP >= 15) Then
                            .Item("DVIG").Total = 15
                        End If
                        'VERSION 4.5 CORRECION DE VIGENCIA NEGATIVA 30/NOV/2010
                        If .Item("DVIG").Total < 0 Then
                            ' A negative result, such as 15 worked days against 17 vacation and
                            ' leave days, is raised to 0.
                            .Item("DVIG").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' The worker key identifies which worker failed. trabajador is assigned as the first
            ' statement of the Try block.
            System.Windows.Forms.MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes DNOM, the payroll days, with three levels of precedence: a captured DNOM, then a
    ''' captured DVIG, then a calculation chosen by PagoVigencia. It reads SEPD Total, which
    ''' c_SEPD_SeptimoDia derives from DNOM and DVIG. The SEPD used here is whatever that concept
    ''' held when this method runs.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trabajador As CLS_TRABAJADORc
        Dim conceptos As CLS_COLLECTION_CONCEPTOS
        Dim MDIAS As Double = 0
        Dim MDIASINCAP As Double = 0
        Dim mDIASTRA As Double = 0 'DIAS TRABAJADOS
        Try
            trabajador = mTRABAJADOR
            conceptos = mCONCEPTOS
            With conceptos
                ' A captured DNOM also overwrites DVIG Total, so anything that reads DVIG later
                ' sees the manual figure.
                If .Item("DNOM").Capturado Then
                    .Item("DNOM").Total = .Item("DNOM").Cap1
                    .Item("DVIG").Total = .Item("DNOM").Cap1
                ' A captured DVIG is copied from its Total, which c_DVIG_DiasTrabajados sets from
                ' Cap1. If that method has not run, the copy takes whatever Total held.
                ElseIf .Item("DVIG").Capturado Then 'DIAS DE VIGENCIA
                    .Item("DNOM").Total = .Item("DVIG").Total
                Else
                    ' With PagoVigencia "SI", MDIAS and MDIASINCAP are still 0 at this point, so
                    ' the result is DiasTrabajados minus DVAC plus SEPD, for example 15 - 1 + 2.5
                    ' = 16.5.
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "SI" Then
                        .Item("DNOM").Total = trabajador.DiasTrabajados - .Item("DVAC").Total
                        mDIASTRA = .Item("DNOM").Total 'LOS DIAS DE LA VIGENCIA
                        .Item("DNOM").Total = mDIASTRA - (MDIAS + MDIASINCAP) + .Item("SEPD").Total
                    Else
                        'VERSION 4.5 CORRECION DE VIGENCIA NEGATIVA 30/NOV/2010
                        mDIASTRA = trabajador.DiasTrabajados + .Item("SEPD").Total
                        ' The base is DiasTrabajados plus SEPD. Vacation and paid-leave days come
                        ' off first, and the eight absence concepts come off afterwards through
                        ' DAUS.
                        MDIAS = .Item("DVAC").Total + .Item("DIASC").Total
                        MDIASINCAP = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total _
                                + .Item("DIASO").Total + .Item("DIASP").Total _
                                + .Item("DIASR").Total + .Item("DIASS").Total
                        .Item("DNOM").Total = mDIASTRA - MDIAS
                        ' This clamp applies before the absences are removed. The clamp after the
                        ' branch catches a negative result of the DAUS subtraction.
                        If .Item("DNOM").Total < 0 Then
                            .Item("DNOM").Total = 0
                        End If
                        ' Each absence Total is copied into its Cap1, so Cap1 and Total of these
                        ' eight concepts agree after this branch, whatever the counters wrote.
                        .Item("DIASF").Cap1 = .Item("DIASF").Total
                        .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                        .Item("DIASM").Cap1 = .Item("DIASM").Total
                        .Item("DIAST").Cap1 = .Item("DIAST").Total
                        .Item("DIASO").Cap1 = .Item("DIASO").Total
                        .Item("DIASP").Cap1 = .Item("DIASP").Total
                        .Item("DIASR").Cap1 = .Item("DIASR").Total
                        .Item("DIASS").Cap1 = .Item("DIASS").Total
                        ' DAUS is rebuilt from eight concepts, adding DINCAP, DIASM and DIAST.
                        ' This replaces the five-concept sum from c_DAUS_DiasDeAusentismos.
                        .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + _
                                .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + _
                             .Item("DIASR").Cap1 + _
                              .Item("DIASS").Cap1
                        .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total + _
                                .Item("DIASO").Total + .Item("DIASP").Total + _
                             .Item("DIASR").Total + _
                              .Item("DIASS").Total
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                                .Item("DIASO").Total + .Item("DIASP").Total + _
                             .Item("DIASR").Total + _
                              .Item("DIASS").Total
                        ' Example: DiasTrabajados 15, SEPD 2.5, DVAC 2 and DIASC 0 give 15.5. With
                        ' DIASF 1 and DINCAP 2, DAUS is 3 and DNOM ends at 12.5.
                        .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                    End If
                End If
                ' This clamp covers every branch, so even a captured negative DNOM is stored as 0.
                If .Item("DNOM").Total < 0 Then
                    .Item("DNOM").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the seventh day as one sixth of the day counts: Cap1 from DNOM Total and Total from
    ''' DVIG Total, whatever PagoVigencia holds. It then rebuilds DAUS Total. Both sixths use
    ''' whatever DNOM and DVIG hold when it runs, so c_DVIG_DiasTrabajados and c_DNOM_DiasDeNomina
    ''' must run first for this period's days to count.
    ''' </summary>
    Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim trabajador As CLS_TRABAJADORc
        Dim dias As Object
        Try
            trabajador = mTRABAJADOR
            Dim periodo As CLS_PERIODO = mPERIODO

            With mCONCEPTOS
                If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    dias = .Item("DNOM").Total / 6
                Else
                    dias = .Item("DVIG").Total / 6
                End If
                ' Example: DNOM 12 and DVIG 15 give Cap1 2 and Total 2.5. These are Double
                ' divisions and are not rounded here.
                .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                .Item("SEPD").Total = .Item("DVIG").Total / 6
                ' A seven-day period zeroes both values, overriding the sixths computed above.
                If periodo.Dias = 7 Then  '/*SI EL PERIODO DE PAGO ES UNA SEMANA NO SE LE PAGA EL SEPTIMO DIA*/
                    .Item("SEPD").Cap1 = 0
                    .Item("SEPD").Total = 0
                End If
                ' With PagoVigencia "NO", DAUS Total gets the same eight-concept sum as in
                ' c_DNOM_DiasDeNomina. Otherwise it is set to the fixed value 7. DAUS Cap1 is not
                ' touched in either case.
                If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + _
                  .Item("DIASO").Total + .Item("DIASP").Total + _
                  .Item("DIASR").Total + .Item("DIASS").Total
                Else
                    .Item("DAUS").Total = 7
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SEPD_SeptimoDia (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds into concept 49 the totals of the perception concepts listed in
    ''' ConceptosPrevisionSocial, then sets EX49 to that sum limited by a ceiling. The ceiling is a
    ''' daily rate multiplied by DNOM plus DPEND days. The rate is UMA_Diario or SalarioMinimoDf,
    ''' depending on the AplicaUma flag of concept 49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SalarioDiario As Integer
            Dim TopePrevision As Double
            ' CInt rounds the day sum to the nearest whole number, with halves going to the even
            ' number, so 12.5 becomes 12 and 13.5 becomes 14. The ceiling computed next is the
            ' rate times these days with the fraction dropped, so a rate of 100.5 and 15 days give
            ' 1507.5, stored as 1507.
            SalarioDiario = CInt(mCONCEPTOS1.Item("DNOM").Total + mCONCEPTOS1.Item("DPEND").Total)
            'NO SE TIENE CONTROL DE UMA: si el concepto 49 "aplica uma" es si, se toma la uma; y si es no se toma el salario minimo df

            TopePrevision = Decimal.Truncate(CDec(CDbl(IIf(mCONCEPTOS1.Item("49").AplicaUma = "SI",
                                                           LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario,
                                                           LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * SalarioDiario))
            Dim mClaveConcepto As String
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Wrapping both the key and the configured list in commas makes the match
                ' whole-key only. The list "4, 49" becomes ",4,49,", which contains ",4," but not
                ' ",9,".
                mClaveConcepto = "," & Concepto.Clave.Trim & ","
                ' *********************   VERSION BASE DATOS NUEVA ******************************
                ' ******************************************************************************
                If InStr("," & Replace(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", mClaveConcepto) And _
                   Concepto.TipoConcepto.Trim() = "P" Then
                    ' Only type "P" concepts count. The loop adds onto whatever Total concept 49
                    ' already holds rather than starting from zero.
                    mCONCEPTOS1.Item("49").Total += Concepto.Total
                End If
            Next
            ' EX49 is set to the accumulated 49 total, limited to TopePrevision.
            mCONCEPTOS1("EX49").Total = If(mCONCEPTOS1.Item("49").Total > TopePrevision, TopePrevision, mCONCEPTOS1.Item("49").Total)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sums the Exento amounts into EXEN Total. Because And binds tighter than Or, the test reads
    ''' as (type "P" and a nonzero Total) or key "49". Concept 49 is therefore included even when
    ''' its Total is 0 or its type is not "P", while a "P" concept with Total 0 is skipped whatever
    ''' its Exento.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SumaExentos As Double = 0
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                If Concepto.TipoConcepto.Trim() = "P" And Concepto.Total <> 0 Or _
                    Concepto.Clave.Trim() = "49" Then
                    SumaExentos += Concepto.Exento
                End If
            Next
            ' EXEN is assigned rather than accumulated, so each call replaces the previous value.
            mCONCEPTOS.Item("EXEN").Total = SumaExentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN Total into a deductible part, FactorSubcidio percent of it, and the
    ''' non-deductible remainder, written to EXDED and EXNDE. It reads EXEN, so
    ''' c_EXEN_EXENTOS_NOMINA_ must run first.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SalarioDiferenciaDeduciible_ As Double
            Dim Porcentaje As Double
            Dim NoDeducible As Double
            Dim Deduciblepel As Double
            Dim mConCo As CLS_COLLECTION_CONCEPTOS
            mConCo = mCONCEPTOS
            ' A FactorSubcidio of zero skips the split and leaves EXDED and EXNDE with their
            ' previous values.
            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio <> 0 Then
                Porcentaje = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio
                SalarioDiferenciaDeduciible_ = (mConCo.Item("EXEN").Total)
                SalarioDiferenciaDeduciible_ = SalarioDiferenciaDeduciible_ * (Porcentaje / 100)

                ' Example: EXEN 1000 and FactorSubcidio 47 give EXDED 470 and EXNDE 530. The two
                ' parts always add back to EXEN.
                NoDeducible = mConCo.Item("EXEN").Total - SalarioDiferenciaDeduciible_

                Deduciblepel = SalarioDiferenciaDeduciible_
                mConCo.Item("EXDED").Total = Deduciblepel
                mConCo.Item("EXNDE").Total = NoDeducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the same three arguments to MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_ for the whole
    ''' computation. This method only adds the error message box.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function


End Class
