' Fills payroll concept totals for one worker and one period by writing into the shared
' CLS_COLLECTION_CONCEPTOS collection, keyed by concept codes such as "65C", "66", "REDO" or
' "DIASF". Simple deductions copy the first captured amount into Total. Concept 66 is derived from
' concept 56, the global gPARAMS02 settings and the yearly accumulations. REDO rounds the net
' amount in TOTA or CHEQ and moves the cents into DEDU, so those totals must already be set when
' it runs. The day concepts count rows in the global tables gdtFALTAS, gdtAUSENTISMOSc and
' gdtINCAPACIDADES for the worker, a date window and a type letter, and every method shows its
' errors in a message box and swallows them, except the rounding method, which also rethrows.
Imports ADODB
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient


Imports LORVAVEX.ESPIRIT.CALCULO.MOD_GENERALES_CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.RECURSOS_HUMANOS.ANEXO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_REPORTES
Imports LORVAVEX.ESPIRIT.RECURSOS_HUMANOS


Partial Public Class CLS_RSA
    Implements I_FORMULARIO


    'FALTANTES


#Region "Descuentos Varios"

    ''' <summary>
    ''' Total takes Cap1 as it stands, with no check of Capturado, sign or size, and the worker and
    ''' period arguments are never read. The function declares no return type and returns nothing,
    ''' so callers depend only on the change it makes to mCONCEPTOS.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65C").Total = .Item("65C").Cap1
            End With

        Catch ex As Exception
            ' A failure here, such as a missing "65C" key, is only shown to the user. Total keeps
            ' whatever value it had before, and the calculation for the worker goes on.
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 65C: the captured Cap1 becomes Total unchanged, whether or not Capturado is
    ''' set.
    ''' </summary>
    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65E").Total = .Item("65E").Cap1
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed, leaving the previous Total of 65E in place.
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "Descuentos Legales"

    ''' <summary>
    ''' Concept 66 is charged only while concept 56 has a nonzero Total, so 56 must be calculated
    ''' before this runs. A captured 66 uses the first nonzero of Cap1, Cap2 and Cap3. Otherwise the
    ''' charge is the gPARAMS02.PolizaSeguroInfonavit amount, less what mANUALES has already
    ''' accumulated for 66 in the bimester.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' If 56 is zero, for example because it has not been calculated yet, 66 is
                    ' forced to zero at the final Else, even when 66 has captured amounts.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado = True Then
                            ' The first nonzero captured amount wins. For example, Cap1 = 0, Cap2
                            ' = 150 and Cap3 = 80 give a Total of 150, and Cap3 is used only when
                            ' both earlier amounts are zero.
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' Reached only when Cap1, Cap2 and Cap3 are all zero, so Total
                                ' ends up as zero.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Once the bimonthly accumulation reaches or passes the policy amount,
                            ' nothing more is charged. Worked example with a policy of 300 and 120
                            ' already accumulated: the bimester's last period charges 180, its
                            ' first period charges the full 300, and any other period also charges
                            ' 180.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                ' IsBimestreFin is tested before IsBimestreInicio. A period
                                ' flagged as both therefore takes the subtracting branch.
                                If mPERIODO.IsBimestreFin Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                ElseIf mPERIODO.IsBimestreInicio Then
                                    ' At the start of a bimester the accumulation in mANUALES is
                                    ' ignored and the full policy amount is charged.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                Else
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                End If
                            Else
                                ' The accumulation already covers the policy, so the remaining
                                ' charge is zero.
                                .Item("66").Total = 0
                            End If
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, and Total of 66 keeps whatever was last assigned
            ' before the failure.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "Retroactividad Varios"

    ''' <summary>
    ''' Copies the captured Cap1 of 69 into its Total. The worker and period are not used.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With

        Catch ex As Exception
            ' Errors are only shown, and Total of 69 is left as it was.
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 of 73 into its Total, with no check of Capturado.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With

        Catch ex As Exception
            ' Errors are only shown, and the calculation goes on with the old Total of 73.
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 of 85 into its Total, the same rule as the other card replacement
    ''' concept 65E.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            ' Errors are only shown, and Total of 85 is left unchanged.
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the captured Cap1 of 86 into its Total.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            ' Errors are only shown, and Total of 86 is left unchanged.
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount of exactly 0.01 becomes a Total of zero, and any other amount passes
    ''' through. For example, 0.01 gives 0 while 0.02 gives 0.02. IIf evaluates both branches and
    ''' returns an Object that is converted back on assignment.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("99").Total = IIf(.Item("99").Cap1 = 0.01, 0, .Item("99").Cap1)
            End With

        Catch ex As Exception
            ' Errors are only shown, and Total of 99 keeps its previous value.
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Must run after TOTA or CHEQ and DEDU hold their final amounts, because it rewrites them. The
    ''' net is rounded to whole units, and the cut-off difference is stored in REDO and added to
    ''' DEDU. Math.Round with no mode uses banker's rounding, so 1234.50 becomes 1234 and 1235.50
    ''' becomes 1236.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim VAL As Double
                Dim VAL2 As Double
                ' Cash workers have TOTA rounded; every other payment type has CHEQ rounded,
                ' and the other total keeps its cents. A null TipoPago raises an error here
                ' that is shown in the message box and passed to the caller with nothing rounded.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Worked example: a TOTA of 1234.56 rounds to 1235.
                    VAL = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the part removed from the net. In the example, 1234.56 -
                    ' 1235 is about -0.44, and it is negative whenever the net was rounded up.
                    VAL2 = .Item("TOTA").Total - VAL
                    ' Rounding to two decimals clears the binary floating-point residue of the
                    ' subtraction, so REDO stores exactly -0.44 in the example.
                    VAL2 = Math.Round(VAL2, 2)
                    .Item("REDO").Total = VAL2
                    .Item("TOTA").Total = VAL
                    ' DEDU grows by the cents kept and shrinks by the cents added. In the example
                    ' it drops by 0.44, while a net of 1234.40 would raise it by 0.40.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' Same steps on CHEQ. For example, 980.70 becomes 981, with a REDO of -0.30.
                    VAL = Math.Round(.Item("CHEQ").Total, 0)
                    VAL2 = .Item("CHEQ").Total - VAL
                    VAL2 = Math.Round(VAL2, 2)
                    .Item("REDO").Total = VAL2
                    .Item("CHEQ").Total = VAL
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
            ' Unlike the other methods here, the error is passed on after being shown, so the
            ' caller can stop the run. If the failure comes at the DEDU step, REDO and the rounded
            ' TOTA or CHEQ have already been written.
            Throw
        End Try
    End Function

#End Region


#Region "Dias"

    ''' <summary>
    ''' Counts unjustified absence days as the rows in gdtFALTAS with type 'F'. A captured value is
    ''' used as it stands. When gPARAMS02.PagoVigencia is anything other than "NO", neither Cap1 nor
    ''' Total is touched.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SOLO VALIDAR VIGENCIA DE CONTRATO
        'SOLO IDENTIFICAR PATRON DE FECHAS SI NO ESTA ACTIVADO PAGO POR VIGENCIA O NO EN SITUACION DE HAJA DE EMPELADO

        Try
            ' Stays zero when no rows match, so a worker with no absences in the window gets a
            ' count of 0.
            Dim mDias As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' The automatic count runs only for the exact text "NO". Any other
                            ' setting leaves DIASF with the values it already had.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mSQL As String
                                'SOLO EN ESTE CASO SE USA EL CORTE CONTABLE
                                Dim FechaBusq1 As Date
                                Dim FechaBusq2 As Date

                                ' Setting "A" takes the period's cut dates, and any other value
                                ' takes the period's own first and last dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaBusq1 = .FechaCorteInicial : FechaBusq2 = .FechaCorteFinal
                                Else
                                    FechaBusq1 = .FechaInicial : FechaBusq2 = .FechaFinal
                                End If
                                ' If the worker's last movement falls inside the window, counting
                                ' starts from that date, so earlier absences are skipped. For
                                ' example, a window of 01/03 to 15/03 with a last movement on
                                ' 10/03 counts only 10/03 to 15/03, and a movement outside the
                                ' window leaves the window as it is.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaBusq1) And (mTRABAJADOR.FechaUltimoMov <= FechaBusq2) Then FechaBusq1 = mTRABAJADOR.FechaUltimoMov

                                ' The filter is a DataTable.Select expression on the columns
                                ' cve146, fha194 and tipo. The worker key is trimmed, and both
                                ' bounds are inclusive and written as dd/MM/yyyy.
                                mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" + _
                                        " and (fha194>='" + Format(FechaBusq1, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaBusq2, "dd/MM/yyyy") + "')" + _
                                        " and (tipo ='F')"

                                ' Each matching row counts as one day, so two rows for the same
                                ' worker and date add two.
                                mDias = gdtFALTAS.Select(mSQL).Length

                                ' Only workers whose payroll type is "1" are capped at 6 days. For
                                ' example, 8 matching rows give 6, and other payroll types keep
                                ' the full count.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And mDias > 6 Then mDias = 6

                                ' The computed count is written to Cap1 as well as Total, but
                                ' Capturado is not set, so the next run counts again.
                                mCONCEPTOS.Item("DIASF").Cap1 = mDias
                                mCONCEPTOS.Item("DIASF").Total = mDias

                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed, leaving DIASF with whatever it held before.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows in gdtAUSENTISMOSc with type 'PP'. Unlike the other day counts, it runs whatever
    ''' PagoVigencia says and applies no six-day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Stays zero when no rows match.
            Dim mDias As Integer = 0

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            Dim mSQL As String
                            'SOLO EN ESTE CASO SE USA EL CORTE CONTABLE
                            Dim FechaBusq1 As Date
                            Dim FechaBusq2 As Date

                            ' The window follows TipoCorteAusentismo, the same setting the
                            ' gdtFALTAS counts use.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                FechaBusq1 = .FechaCorteInicial : FechaBusq2 = .FechaCorteFinal
                            Else
                                FechaBusq1 = .FechaInicial : FechaBusq2 = .FechaFinal
                            End If
                            ' A last movement inside the window moves its start forward to that
                            ' date, as in the other day counts.
                            If (mTRABAJADOR.FechaUltimoMov >= FechaBusq1) And (mTRABAJADOR.FechaUltimoMov <= FechaBusq2) Then FechaBusq1 = mTRABAJADOR.FechaUltimoMov

                            ' Same column names as the gdtFALTAS filters, but matching the
                            ' two-letter type 'PP'.
                            mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" + _
                                    " and (fha194>='" + Format(FechaBusq1, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaBusq2, "dd/MM/yyyy") + "')" + _
                                    " and (tipo ='PP')"

                            ' No cap on the count, so a payroll type "1" worker with 9 matching
                            ' rows gets 9.
                            mDias = gdtAUSENTISMOSc.Select(mSQL).Length

                            ' Both Cap1 and Total take the count, and Capturado stays unset.
                            mCONCEPTOS.Item("DPXP").Cap1 = mDias
                            mCONCEPTOS.Item("DPXP").Total = mDias

                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            ' Errors are shown and swallowed, and DPXP keeps its earlier values.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES with type 'I'. It uses the same steps as the absence counts,
    ''' but the table's columns are CLAVE_TRABAJADOR and FECHA, and the window setting comes from
    ''' TipoCorteIncapacidades.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SOLO VALIDAR VIGENCIA DE CONTRATO INCAPACIDAD
        'SOLO IDENTIFICAR PATRON DE FECHAS SI NO ESTA ACTIVADO PAGO POR VIGENCIA O NO EN SITUACION DE HAJA DE EMPELADO
        Try

            ' Stays zero when no rows match.
            Dim mDias As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            ' Without PagoVigencia = "NO", DINCAP keeps its previous Cap1 and
                            ' Total.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mSQL As String
                                'SOLO EN ESTE CASO SE USA EL CORTE CONTABLE
                                Dim FechaBusq1 As Date
                                Dim FechaBusq2 As Date

                                ' The incapacity counts use their own cut setting, so absences and
                                ' incapacities can be counted over different windows in the same
                                ' period.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaBusq1 = .FechaCorteInicial : FechaBusq2 = .FechaCorteFinal
                                Else
                                    FechaBusq1 = .FechaInicial : FechaBusq2 = .FechaFinal
                                End If
                                ' Starts counting at the last movement date when that date lies
                                ' inside the window.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaBusq1) And (mTRABAJADOR.FechaUltimoMov <= FechaBusq2) Then FechaBusq1 = mTRABAJADOR.FechaUltimoMov

                                ' Bounds are inclusive and written as dd/MM/yyyy, and each
                                ' matching row adds one day.
                                mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" + _
                                       " and (FECHA>='" + Format(FechaBusq1, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaBusq2, "dd/MM/yyyy") + "')" + _
                                       " and (tipo ='I')"

                                mDias = gdtINCAPACIDADES.Select(mSQL).Length

                                ' Payroll type "1" is capped at 6 days, and other types are not
                                ' capped.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And mDias > 6 Then mDias = 6

                                ' The count goes to both Cap1 and Total, and Capturado is left
                                ' unset.
                                mCONCEPTOS.Item("DINCAP").Cap1 = mDias
                                mCONCEPTOS.Item("DINCAP").Total = mDias

                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'M' rows in gdtINCAPACIDADES, the same table as DINCAP and DIAST, which use the
    ''' letters 'I' and 'T', so each row feeds only the concept of its letter.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SOLO VALIDAR VIGENCIA DE CONTRATO INCAPACIDAD
        'SOLO IDENTIFICAR PATRON DE FECHAS SI NO ESTA ACTIVADO PAGO POR VIGENCIA O NO EN SITUACION DE HAJA DE EMPELADO


        Try

            ' Stays zero when no rows match.
            Dim mDias As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            ' Without PagoVigencia = "NO", DIASM is left as it was.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mSQL As String
                                'SOLO EN ESTE CASO SE USA EL CORTE CONTABLE
                                Dim FechaBusq1 As Date
                                Dim FechaBusq2 As Date

                                ' Window setting from TipoCorteIncapacidades: "A" takes the cut
                                ' dates, and anything else takes the period dates.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaBusq1 = .FechaCorteInicial : FechaBusq2 = .FechaCorteFinal
                                Else
                                    FechaBusq1 = .FechaInicial : FechaBusq2 = .FechaFinal
                                End If
                                ' Moves the start to a last movement that falls inside the window.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaBusq1) And (mTRABAJADOR.FechaUltimoMov <= FechaBusq2) Then FechaBusq1 = mTRABAJADOR.FechaUltimoMov

                                mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" + _
                                       " and (FECHA>='" + Format(FechaBusq1, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaBusq2, "dd/MM/yyyy") + "')" + _
                                       " and (tipo ='M')"

                                ' One day per matching row.
                                mDias = gdtINCAPACIDADES.Select(mSQL).Length

                                ' Payroll type "1" is capped at 6 days.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And mDias > 6 Then mDias = 6

                                ' The count is stored in both Cap1 and Total.
                                mCONCEPTOS.Item("DIASM").Cap1 = mDias
                                mCONCEPTOS.Item("DIASM").Total = mDias

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'T' rows in gdtINCAPACIDADES, with the same window, shift and cap rules as
    ''' DINCAP.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SOLO VALIDAR VIGENCIA DE CONTRATO INCAPACIDAD
        'SOLO IDENTIFICAR PATRON DE FECHAS SI NO ESTA ACTIVADO PAGO POR VIGENCIA O NO EN SITUACION DE HAJA DE EMPELADO

        Try

            ' Stays zero when no rows match.
            Dim mDias As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else

                            ' Without PagoVigencia = "NO", DIAST is left as it was.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mSQL As String
                                'SOLO EN ESTE CASO SE USA EL CORTE CONTABLE
                                Dim FechaBusq1 As Date
                                Dim FechaBusq2 As Date

                                ' Window setting from TipoCorteIncapacidades.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    FechaBusq1 = .FechaCorteInicial : FechaBusq2 = .FechaCorteFinal
                                Else
                                    FechaBusq1 = .FechaInicial : FechaBusq2 = .FechaFinal
                                End If
                                ' Moves the start to a last movement inside the window.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaBusq1) And (mTRABAJADOR.FechaUltimoMov <= FechaBusq2) Then FechaBusq1 = mTRABAJADOR.FechaUltimoMov

                                mSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" + _
                                       " and (FECHA>='" + Format(FechaBusq1, "dd/MM/yyyy") + "' and FECHA<='" + Format(FechaBusq2, "dd/MM/yyyy") + "')" + _
                                       " and (tipo ='T')"

                                ' One day per matching row.
                                mDias = gdtINCAPACIDADES.Select(mSQL).Length

                                ' Payroll type "1" is capped at 6 days.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And mDias > 6 Then mDias = 6

                                ' The count is stored in both Cap1 and Total.
                                mCONCEPTOS.Item("DIAST").Cap1 = mDias
                                mCONCEPTOS.Item("DIAST").Total = mDias

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'O' rows in gdtFALTAS, with the same window, shift and cap rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SOLO VALIDAR VIGENCIA DE CONTRATO
        'SOLO IDENTIFICAR PATRON DE FECHAS SI NO ESTA ACTIVADO PAGO POR VIGENCIA O NO EN SITUACION DE HAJA DE EMPELADO


        Try
            Dim mDias As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            ' Without PagoVigencia = "NO", DIASO is left as it was.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mSQL As String
                                'SOLO EN ESTE CASO SE USA EL CORTE CONTABLE
                                Dim FechaBusq1 As Date
                                Dim FechaBusq2 As Date

                                ' Window setting from TipoCorteAusentismo.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaBusq1 = .FechaCorteInicial : FechaBusq2 = .FechaCorteFinal
                                Else
                                    FechaBusq1 = .FechaInicial : FechaBusq2 = .FechaFinal
                                End If
                                ' Moves the start to a last movement inside the window.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaBusq1) And (mTRABAJADOR.FechaUltimoMov <= FechaBusq2) Then FechaBusq1 = mTRABAJADOR.FechaUltimoMov

                                mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" + _
                                        " and (fha194>='" + Format(FechaBusq1, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaBusq2, "dd/MM/yyyy") + "')" + _
                                        " and (tipo ='O')"

                                ' One day per matching row.
                                mDias = gdtFALTAS.Select(mSQL).Length

                                ' Payroll type "1" is capped at 6 days.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And mDias > 6 Then mDias = 6

                                ' The count is stored in both Cap1 and Total.
                                mCONCEPTOS.Item("DIASO").Cap1 = mDias
                                mCONCEPTOS.Item("DIASO").Total = mDias


                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'P' rows in gdtFALTAS. Only a tipo of exactly 'P' matches, so the 'PP' rows that
    ''' DPXP reads from gdtAUSENTISMOSc are a separate set.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mDias As Integer = 0

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            ' Without PagoVigencia = "NO", DIASP is left as it was.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mSQL As String
                                'SOLO EN ESTE CASO SE USA EL CORTE CONTABLE
                                Dim FechaBusq1 As Date
                                Dim FechaBusq2 As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaBusq1 = .FechaCorteInicial : FechaBusq2 = .FechaCorteFinal
                                Else
                                    FechaBusq1 = .FechaInicial : FechaBusq2 = .FechaFinal
                                End If
                                ' Moves the start to a last movement inside the window.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaBusq1) And (mTRABAJADOR.FechaUltimoMov <= FechaBusq2) Then FechaBusq1 = mTRABAJADOR.FechaUltimoMov

                                mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" + _
                                        " and (fha194>='" + Format(FechaBusq1, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaBusq2, "dd/MM/yyyy") + "')" + _
                                        " and (tipo ='P')"

                                ' One day per matching row.
                                mDias = gdtFALTAS.Select(mSQL).Length

                                ' Payroll type "1" is capped at 6 days.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And mDias > 6 Then mDias = 6

                                ' The count is stored in both Cap1 and Total.
                                mCONCEPTOS.Item("DIASP").Cap1 = mDias
                                mCONCEPTOS.Item("DIASP").Total = mDias

                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'R' rows in gdtFALTAS, one per row, with the same window, shift and six-day cap
    ''' as the other gdtFALTAS counts.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDias As Integer = 0
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        If mCONCEPTOS.Item("DIASR").Capturado = True Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else

                            ' Without PagoVigencia = "NO", DIASR is left as it was.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mSQL As String
                                'SOLO EN ESTE CASO SE USA EL CORTE CONTABLE
                                Dim FechaBusq1 As Date
                                Dim FechaBusq2 As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaBusq1 = .FechaCorteInicial : FechaBusq2 = .FechaCorteFinal
                                Else
                                    FechaBusq1 = .FechaInicial : FechaBusq2 = .FechaFinal
                                End If
                                ' Moves the start to a last movement inside the window.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaBusq1) And (mTRABAJADOR.FechaUltimoMov <= FechaBusq2) Then FechaBusq1 = mTRABAJADOR.FechaUltimoMov

                                mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" + _
                                        " and (fha194>='" + Format(FechaBusq1, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaBusq2, "dd/MM/yyyy") + "')" + _
                                        " and (tipo ='R')"


                                ' One count per matching row.
                                mDias = gdtFALTAS.Select(mSQL).Length

                                ' Payroll type "1" is capped at 6.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And mDias > 6 Then mDias = 6

                                ' The count is stored in both Cap1 and Total.
                                mCONCEPTOS.Item("DIASR").Cap1 = mDias
                                mCONCEPTOS.Item("DIASR").Total = mDias

                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed.
            MessageBox.Show("c_DIASR_DiasRetardo: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'S' rows in gdtFALTAS, with the same window, shift and cap rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mDias As Integer = 0

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("DIASS").Capturado = True Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            ' Without PagoVigencia = "NO", DIASS is left as it was.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim mSQL As String
                                'SOLO EN ESTE CASO SE USA EL CORTE CONTABLE
                                Dim FechaBusq1 As Date
                                Dim FechaBusq2 As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    FechaBusq1 = .FechaCorteInicial : FechaBusq2 = .FechaCorteFinal
                                Else
                                    FechaBusq1 = .FechaInicial : FechaBusq2 = .FechaFinal
                                End If
                                ' Moves the start to a last movement inside the window.
                                If (mTRABAJADOR.FechaUltimoMov >= FechaBusq1) And (mTRABAJADOR.FechaUltimoMov <= FechaBusq2) Then FechaBusq1 = mTRABAJADOR.FechaUltimoMov

                                mSQL = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" + _
                                        " and (fha194>='" + Format(FechaBusq1, "dd/MM/yyyy") + "' and fha194<='" + Format(FechaBusq2, "dd/MM/yyyy") + "')" + _
                                        " and (tipo ='S')"

                                ' One day per matching row.
                                mDias = gdtFALTAS.Select(mSQL).Length

                                ' Payroll type "1" is capped at 6 days.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And mDias > 6 Then mDias = 6

                                ' The count is stored in both Cap1 and Total.
                                mCONCEPTOS.Item("DIASS").Cap1 = mDias
                                mCONCEPTOS.Item("DIASS").Total = mDias

                            End If

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown and swallowed, so DIASS keeps its previous values.
            MessageBox.Show("c_DIASS_DiasSuspendido: " + ex.Message)
        End Try
    End Function

#End Region

End Class
