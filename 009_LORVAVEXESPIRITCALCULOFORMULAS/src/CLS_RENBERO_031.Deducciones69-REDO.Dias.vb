' Computes per-worker payroll deduction and day-count concepts, all stored in one shared concept
' collection keyed by code strings such as "77", "TOTA" or "DIASF". Each method receives the
' worker, the period and that collection, writes its concept's Total (and sometimes Cap1), and
' returns no value. Any exception is shown in a message box and swallowed, so the run continues
' with the concept left as far as it got. Most deductions just copy a captured amount. The others
' work from the daily salary, from other concepts (DNOM, TOTA, DEDU), or from global absence and
' incapacity tables filtered by worker and date range, with gPARAMS02 choosing the range. Call
' order matters: the union fee reads DNOM, rounding reads TOTA and changes DEDU, and two methods
' both write concept "77", so whichever runs later decides its Total.
Imports System.Windows.Forms

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

    '******************************************************************************
    '******************************************************************************
    '********************READ ME_SECCIÓN DE MODIFICACIONES*************************
    '******************************************************************************
    ' Fecha        :  Modificado por   :  Descripción del cambio                   
    ' d/m/a        :  Nombre de quien modificó (Puesto quien solicitó el cambio)   
    ' DD.MM.YYYYY  :* Descripción breve del cambio en el código.                   
    ' DD.MM.YYYYY  :*       *       *       *       *       *       *       *       
    '******************************************************************************
    '******************************************************************************
#Region "Formulas Nueva Estructura"

#Region "Conceptos Capturados"

    ''' <summary>
    ''' Sets concept "77" either from the captured amount or from a rule by worker type and company
    ''' code. Its result is Nothing; callers get the outcome only through mCONCEPTOS.
    ''' </summary>
    Public Function d_77_CUOTA_SINDICAL_MUSICOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------

            With mCONCEPTOS
                With mTRABAJADOR

                    ' A captured value always wins over the formula, even when Cap1 is zero.
                    If mCONCEPTOS.Item("77").Capturado Then
                        mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap1
                    Else
                        ' Mid returns whatever characters exist when TipoTrabajador is shorter
                        ' than two, so short types just fail the match instead of throwing.
                        If Mid(.TipoTrabajador.Trim, 1, 2) = "SM" Then

                            If .ClaveCompania.Trim = "001" Or .ClaveCompania.Trim = "002" Then
                                ' The fee is 5% of daily salary times the DNOM total, so DNOM must
                                ' already be computed. Example: SueldoDiario 500 and DNOM 15 give
                                ' 500 × 0.05 × 15 = 375.
                                mCONCEPTOS.Item("77").Total = .SueldoDiario * 0.05 * mCONCEPTOS.Item("DNOM").Total
                            End If
                            ' This company gets a flat 284 whatever the salary or days. Any
                            ' company code other than the three tested leaves Total at its prior
                            ' value.
                            If .ClaveCompania.Trim = "004" Then
                                mCONCEPTOS.Item("77").Total = 284
                            End If
                        End If
                    End If

                End With
            End With

            '----------------------------------------------------------
        Catch ex As Exception
            ' The message names the method so the user can tell which concept failed, but
            ' processing is not stopped and nothing is rethrown.
            MessageBox.Show("d_77_CUOTA_SINDICAL_MUSICOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the other captured-only deductions: Total is set to Cap1 only when Capturado
    ''' is True. Otherwise Total is not touched, so any value set earlier survives.
    ''' </summary>
    Public Function d_78_ESTACIONAMIENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' There is no formula fallback, so an uncaptured "78" contributes nothing new in
                ' this call.
                If .Item("78").Capturado Then
                    .Item("78").Total = .Item("78").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_78_ESTACIONAMIENTO_ : " & ex.Message)
        End Try
    End Function


    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' Concept codes with a letter suffix such as "78A" are separate keys in the
                ' collection, independent of "78".
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' The captured amount is used as-is, with no sign check or cap, so a negative Cap1
                ' becomes a negative Total.
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' Item is looked up by code on each access. A missing "80" key would raise inside
                ' the Try and be reported in the message box.
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' Copying only under Capturado means a worker with nothing captured keeps whatever
                ' Total the collection already held.
                If .Item("81").Capturado Then
                    .Item("81").Total = .Item("81").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------  27/09/2006
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' Medical expense deductions are taken purely from captured input. No salary or
                ' period data is read here.
                If .Item("82").Capturado Then
                    .Item("82").Total = .Item("82").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                If .Item("83").Capturado Then
                    .Item("83").Total = .Item("83").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------

    '----------------------------------------------------------
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' mTRABAJADOR and mPERIODO are accepted only to match the common signature and are
                ' not read.
                If .Item("84").Capturado Then
                    .Item("84").Total = .Item("84").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------------------

    '-------------------------------------------------------------------------------------- 12/01/2012
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' Same captured copy as the others, keyed by "84A".
                If .Item("84A").Capturado Then
                    .Item("84A").Total = .Item("84A").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------------- 12/01/2012

    '--------------------------- 06/09/2016--------------------------------------------------------------------------
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' The "69" concept is filled only from captured input. Nothing else in this file
                ' reads or writes it.
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------------------


    '--------------------------------------------------------------------------------------
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' The "73" Total is Cap1 when captured and otherwise left unchanged.
                If .Item("73").Capturado Then
                    .Item("73").Total = .Item("73").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------------------


    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This is a second writer of concept "77". Unlike the union-fee method, it resets Total to
        ' zero first, so an uncaptured "77" ends at 0 if this runs last.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        ' Cap1 is read as hours, priced at one eighth of the daily salary.
                        ' Example: SueldoDiario 400 and Cap1 3 give 400 / 8 × 3 = 150.
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then

                            mCONCEPTOS.Item("77").Total = (.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1
                        End If
                        ' A nonzero Cap2 overrides the hour-based amount as a direct amount. Cap1
                        ' 3 and Cap2 200 end with Total 200, not 150.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            ' When an error occurs after the reset, Total may be left at 0 rather than at its
            ' previous value.
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' The card replacement charge comes only from the captured amount.
                If .Item("85").Capturado Then
                    .Item("85").Total = .Item("85").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------

    '----------------------------------------------------------
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' Like "85", this deduction is only the captured value copied to Total.
                If .Item("86").Capturado Then
                    .Item("86").Total = .Item("86").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' Total mirrors Cap1 when captured. Nothing here limits it against pay.
                If .Item("87").Capturado Then
                    .Item("87").Total = .Item("87").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------

    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' "90" and "91" are handled identically but are separate keys, so both can carry
                ' amounts in the same run.
                If .Item("90").Capturado Then
                    .Item("90").Total = .Item("90").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' Mirrors the "90" logic for its own key.
                If .Item("91").Capturado Then
                    .Item("91").Total = .Item("91").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Unlike the captured-only methods, this always overwrites Cap1 and Total, so any manually
        ' captured "99" amount is replaced.
        Try
            '-----------------------------------------------------------
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' Inside the innermost With, .SecuenciaActual and .Clave refer to
                        ' mPERIODO; only the worker key is qualified explicitly. The amount comes
                        ' from the shared lookup CLS_CONCEPTO.GetSobreGiro.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1

                    End With
                End With
            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'TOMAR PARTE DECIMAL DE TOTA (TOTAL) Y SUMARLO AL REDO CUANDO EL TIPO DE PAGO SEA EFECTIVO
        ' Applies only when TipoPago, trimmed and upper-cased, is "EFECTIVO". For other payment
        ' types REDO, TOTA and DEDU are left as they were.
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode rounds halves to even, so 1234.5 becomes 1234 and
                    ' 1235.5 becomes 1236.
                    Dim TOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the rounded amount minus TOTA's original value, sign
                    ' reversed. Example: TOTA 1234.56 rounds to 1235, giving 1234.56 − 1235 =
                    ' −0.44.
                    Dim Redondeo As Double = .Item("TOTA").Total - TOTA
                    ' Rounding to two places removes floating-point residue such as −0.4399999
                    ' before it is stored.
                    Redondeo = Math.Round(Redondeo, 2)
                    ' REDO is overwritten, not accumulated. A second call sees an already whole
                    ' TOTA and sets REDO to 0.
                    .Item("REDO").Total = Redondeo
                    .Item("TOTA").Total = TOTA
                    ' DEDU is accumulated, so in the example it drops by 0.44 while TOTA rises by
                    ' 0.44. Calling this twice adds only the first difference, because the second
                    ' is zero.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Conceptos Calculados"

    ''' <summary>
    ''' Aguinaldo days come only from capture. With nothing captured, DAGU keeps its prior Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    '------------------------------------------ 14/01/2011 -----
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-----------------------------------------------------------
            With mCONCEPTOS

                ' PTU days follow the same captured-only rule under key "DPTU".
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If

            End With
            '----------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    '---------------------------------------------------------- 16/03/2014
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts unjustified absence days for the worker in the payroll window unless a value was
        ' captured. The count is written to both Cap1 and Total.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim totalFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' When PagoVigencia is anything but "NO", nothing is computed and
                            ' DIASF keeps whatever Total it already had.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCriterio As String
                                Dim mFechaInicio, mFechaFin As Date
                                ' Setting "A" uses the period's cut-off dates instead of its pay
                                ' dates as the counting window.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mFechaInicio = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaInicio = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If


                                ' When the worker's last movement date falls inside the window,
                                ' counting starts there. Absences before that movement are then
                                ' excluded.
                                If (mTRABAJADOR.FechaUltimoMov >= mFechaInicio) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                                    mFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Single quotes in the worker key are doubled so the DataTable
                                ' filter expression stays well formed. The filter matches rows by
                                ' cve146, by the fha194 date range (both ends inclusive) and by
                                ' tipo 'F'.
                                mCriterio = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='F')"

                                ' The count is the number of matching rows, so each row is one
                                ' day. Duplicate rows for the same date would each be counted.
                                totalFaltas = gdtFALTAS.Select(mCriterio).Length
                                'quincenales falta sin sueldo, máximo sábado y domingo
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (totalFaltas > 6) Then
                                    totalFaltas = 6
                                End If
                                ' Writing Cap1 too keeps the computed count visible in the
                                ' captured field, without setting Capturado.
                                mCONCEPTOS.Item("DIASF").Cap1 = totalFaltas
                                mCONCEPTOS.Item("DIASF").Total = totalFaltas
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts paternity-leave days for the worker in the window unless captured.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim totalPermiso As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' Unlike the absence and incapacity counts, this one has no
                            ' PagoVigencia check and no cap, so every matching row counts.
                            Dim mCriterio As String
                            Dim mFechaInicio, mFechaFin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicio = .FechaCorteInicial
                                mFechaFin = .FechaCorteFinal
                            Else


                                mFechaInicio = .FechaInicial
                                mFechaFin = .FechaFinal
                            End If


                            ' The same last-movement rule as DIASF moves the start date forward
                            ' when the movement falls inside the window.
                            If (mTRABAJADOR.FechaUltimoMov >= mFechaInicio) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                                mFechaInicio = mTRABAJADOR.FechaUltimoMov
                            End If
                            mCriterio = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                        "(fha194>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and " & _
                                        "(tipo ='PP')"

                            ' Rows come from gdtAUSENTISMOSc with tipo 'PP'. The key, date and
                            ' type columns follow the same layout as in the absence table.
                            totalPermiso = gdtAUSENTISMOSc.Select(mCriterio).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = totalPermiso
                            mCONCEPTOS.Item("DPXP").Total = totalPermiso

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Counts general-illness incapacity days (tipo 'I', clasificacion 'E') in the window
        ' unless captured.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim totalFaltas As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCriterio As String
                                Dim mFechaInicio, mFechaFin As Date

                                ' This window is chosen by TipoCorteIncapacidades, separately from
                                ' the absence setting, so the two counts can use different date
                                ' ranges.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaInicio = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaInicio = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If


                                If (mTRABAJADOR.FechaUltimoMov >= mFechaInicio) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                                    mFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The incapacity table uses CLAVE_TRABAJADOR and FECHA columns.
                                ' The date range is inclusive at both ends.
                                mCriterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(FECHA>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='I') and (clasificacion = 'E')"

                                totalFaltas = gdtINCAPACIDADES.Select(mCriterio).Length

                                ' Categories starting with "S" are capped at 6 days. Example: 8
                                ' rows give 6.
                                If (Mid(.Categoria, 1, 1) = "S") And (totalFaltas > 6) Then
                                    totalFaltas = 6
                                End If
                                ' VB's And evaluates all four conditions. The cap of 15 applies
                                ' only for a "Q" category with CategoriaFactor "C" when
                                ' gPARAMS02.PagoConfianza is True. Example: 20 rows give 15.
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And totalFaltas > 15 Then
                                    totalFaltas = 15
                                End If
                                ' Both fields get the final count, after any cap is applied.
                                mCONCEPTOS.Item("DINCAP").Cap1 = totalFaltas
                                mCONCEPTOS.Item("DINCAP").Total = totalFaltas


                            End If

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same procedure as DINCAP, but it counts maternity incapacity rows (clasificacion 'M') into
    ''' DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim totalFaltas As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            ' When PagoVigencia is not "NO", DIASM is left untouched unless it was
                            ' captured.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim mCriterio As String
                                Dim mFechaInicio, mFechaFin As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    mFechaInicio = .FechaCorteInicial
                                    mFechaFin = .FechaCorteFinal
                                Else
                                    mFechaInicio = .FechaInicial
                                    mFechaFin = .FechaFinal
                                End If


                                ' The same last-movement adjustment applies, so maternity days
                                ' before a movement inside the window are not counted.
                                If (mTRABAJADOR.FechaUltimoMov >= mFechaInicio) And (mTRABAJADOR.FechaUltimoMov <= mFechaFin) Then
                                    mFechaInicio = mTRABAJADOR.FechaUltimoMov
                                End If

                                mCriterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                            "(FECHA>='" & Format(mFechaInicio, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFin, "dd/MM/yyyy") & "') and " & _
                                            "(tipo ='I') and (clasificacion = 'M')"

                                totalFaltas = gdtINCAPACIDADES.Select(mCriterio).Length

                                ' The same category caps as DINCAP apply: 6 for categories
                                ' starting with "S", and 15 for the "Q"/"C" case when
                                ' PagoConfianza is set.
                                If (Mid(.Categoria, 1, 1) = "S") And (totalFaltas > 6) Then
                                    totalFaltas = 6
                                End If
                                If Mid(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And totalFaltas > 15 Then
                                    totalFaltas = 15
                                End If
                                ' The count goes to Cap1 and Total as in the other day counters.
                                mCONCEPTOS.Item("DIASM").Cap1 = totalFaltas
                                mCONCEPTOS.Item("DIASM").Total = totalFaltas


                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' An error here leaves DIASM at whatever value it held before the failing step.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
