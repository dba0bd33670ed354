' Computes the totals of single concepts in a worker's concept collection for one period, mostly
' deductions plus a set of day counts. Nearly every method follows one pattern: if the concept is
' marked Capturado, its captured value is used. Otherwise the total is computed from the period,
' the worker, the global parameters in gPARAMS02, or the global tables gdtFALTAS, gdtAUSENTISMOSc
' and gdtINCAPACIDADES. Several methods read totals of other concepts (56, 08A, 31, EX31, 31A,
' PGR3), so those must already be computed when these run. Each method catches any exception and
' shows it in a message box instead of passing it on, leaving the concept as far as it got.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO

#Region "Formulas"

    ''' <summary>
    ''' Sets concept 66 only when concept 56 has a nonzero total. A captured 66 takes the first
    ''' nonzero of Cap1, Cap2, Cap3. Otherwise the amount is spread over the periods of a bimester
    ''' until the annual bimonthly accumulation reaches gPARAMS02.PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        If mCONCEPTOS("56").Total <> 0 Then
                            If mCONCEPTOS("66").Capturado Then
                                ' When Cap1, Cap2 and Cap3 are all zero, the final Else assigns
                                ' Cap1, so a captured concept with no amounts gets a total of
                                ' zero.
                                If mCONCEPTOS("66").Cap1 <> 0 Then
                                    mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap1
                                ElseIf mCONCEPTOS("66").Cap2 <> 0 Then
                                    mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap2
                                ElseIf mCONCEPTOS("66").Cap3 <> 0 Then
                                    mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap3
                                Else
                                    mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap1
                                End If
                            Else
                                ' Once the accumulated amount in mANUALES equals or exceeds the
                                ' policy amount, the branch below gives zero, so nothing more is
                                ' charged in that bimester.
                                If mANUALES("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        ' The last period of the bimester charges whatever is
                                        ' still missing. Example: policy 300 with 200 already
                                        ' accumulated gives 100, regardless of what the per-period
                                        ' share would have been.
                                        mCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                                    Else
                                        ' Other periods charge an equal share. Example: policy 300
                                        ' over 4 periods gives 75. This does not look at the
                                        ' accumulation, so the closing period absorbs any
                                        ' difference.
                                        mCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    mCONCEPTOS("66").Total = 0
                                End If
                            End If
                        Else
                            ' Without a nonzero concept 56, concept 66 is forced to zero even if
                            ' it was captured.
                            mCONCEPTOS("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' An exception leaves concept 66 with whatever total it had when the failure happened.
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the captured Cap1 of concept 68 into its total. When 68 is not captured, its total is
    ''' left as it was and nothing is computed.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("68").Capturado Then .Item("68").Total = .Item("68").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 71D is charged only in the period that closes a month, and only from its captured
    ''' Cap1.
    ''' </summary>
    Public Function d_71D_PRESTAMO_PERSONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    ' Zeroing first makes the total zero in every period that does not close a
                    ' month, and in month-closing periods when nothing was captured.
                    mCONCEPTOS.Item("71D").Total = 0
                    If .IsMesFin Then
                        If mCONCEPTOS.Item("71D").Capturado Then mCONCEPTOS.Item("71D").Total = mCONCEPTOS.Item("71D").Cap1
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_71D_PRESTAMO_PERSONAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 75 takes its captured Cap1 as its total; an uncaptured 75 keeps its existing total.
    ''' </summary>
    Public Function d_75_DESCUENTOS_COMEDOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("75").Capturado Then .Item("75").Total = .Item("75").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_DESCUENTOS_COMEDOR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only rule for concept 84: Cap1 becomes the total, and nothing happens
    ''' otherwise.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado Then .Item("84").Total = .Item("84").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 85 is never computed here; only a captured Cap1 sets its total.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado Then .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 86 follows the same rule: its captured Cap1 is copied to Total, and an uncaptured 86
    ''' is untouched.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado Then .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 51B as tax on three amounts: the 08A total, the 31 total net of EX31, and
    ''' the 31A total. Each is included only when its concept has Reglamento 86. For each amount, a
    ''' scaled share is added to a monthly salary. The extra tax this causes, divided by the share,
    ''' gives a rate, and that rate is applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim xCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim xSueldoMensual As Double
        Dim ImporteBase As Double
        Dim xDias31 As Double
        Dim ImporteISPT_prima As Double
        Dim ISPT_Tasa As Double
        Dim ISPT_PTU As Double
        Dim ISPT_31 As Double
        Dim ISPT_31A As Double

        Dim xIMPUESTOS As New CLS_IMPUESTOS
        Dim xIMPUESTOS_PRIMA = New CLS_IMPUESTOS
        Dim xIMPUESTOS_PRIMA_Sub As New CLS_IMPUESTOS


        Try
            xCONCEPTOS = mCONCEPTOS
            Dim xAno = Year(mPERIODO.FechaInicial)
            Dim xMes = Month(mPERIODO.FechaInicial)
            Dim xDiasM = DateTime.DaysInMonth(xAno, xMes)
            ' The monthly base always uses 30 days, whatever the month's real length, unlike
            ' d_51xx_REGLAMENTO_79_, which uses the calendar days of the month.
            xSueldoMensual = (mTRABAJADOR.SueldoDiario * 30)
            ISPT_31 = 0
            ISPT_31A = 0

            ' Tax on the salary alone; every block below subtracts this ISPT from the tax on
            ' salary plus the share to isolate the extra tax.
            xIMPUESTOS.CalculoReglamento113SinSubsEmp_(xSueldoMensual)

            'CALCULO DEL ISPT POR COMPENSACION DE P.T.U. => '51B' modificado para el 2010
            If xCONCEPTOS.Item("51B").Capturado Then
                ' A captured 51B replaces the whole calculation with Cap1, including zero.
                xCONCEPTOS.Item("51B").Total = xCONCEPTOS.Item("51B").Cap1
            Else
                '****************************************************************
                ' ISPT APLICADO SOBRE EL PROPORCIONAL DE LA PTU
                '****************************************************************
                If xCONCEPTOS.Item("08A").Reglamento = 86 Then
                    ' The full 08A total is the base. Its result goes into ISPT_31A, while the two
                    ' blocks after it add into ISPT_31.
                    ImporteBase = xCONCEPTOS.Item("08A").Total

                    ' Example: a base of 3650 gives 3650 / 365 * 30.4 = 304 to add to the monthly
                    ' salary.
                    xDias31 = ImporteBase / 365 * 30.4

                    'Proporcional => para el ISPT_Prima 
                    ImporteISPT_prima = xSueldoMensual + xDias31

                    ' xIMPUESTOS_PRIMA is reused by all three blocks, so its ISPT must be read
                    ' right after each call, before the next call overwrites it.
                    xIMPUESTOS_PRIMA.CalculoReglamento113SinSubsEmp_(ImporteISPT_prima)

                    'Impuesto Proporcional
                    ISPT_PTU = xIMPUESTOS_PRIMA.ISPT - xIMPUESTOS.ISPT

                    If xDias31 <> 0 Then
                        ' Example: if salary plus 304 is taxed 30.4 more than salary alone, the
                        ' rate is 30.4 / 304 = 0.1, and 3650 * 0.1 = 365 is charged on the full
                        ' base.
                        ISPT_Tasa = ISPT_PTU / xDias31
                        ISPT_31A = ImporteBase * ISPT_Tasa
                    Else
                        ' A zero base gives no share, and dividing by it in Double would give NaN
                        ' rather than an error, so the tax is set to zero directly.
                        ISPT_31A = 0
                    End If
                Else
                    ISPT_31A = 0
                End If

                '****************************************************************
                ' ISPT APLICADO SOBRE LOS DIAS AGUINALDO
                '****************************************************************
                If xCONCEPTOS.Item("31").Reglamento = 86 Then
                    ' Only the part of concept 31 above the EX31 total is taxed here. A negative
                    ' difference yields a negative share and can push the sum below zero.
                    ImporteBase = xCONCEPTOS.Item("31").Total - xCONCEPTOS.Item("EX31").Total

                    xDias31 = ImporteBase / 365 * 30.4

                    'Proporcional => para el ISPT_Prima 
                    ImporteISPT_prima = xSueldoMensual + xDias31

                    xIMPUESTOS_PRIMA.CalculoReglamento113SinSubsEmp_(ImporteISPT_prima)

                    'Impuesto Proporcional
                    ISPT_PTU = xIMPUESTOS_PRIMA.ISPT - xIMPUESTOS.ISPT

                    If xDias31 <> 0 Then
                        ISPT_Tasa = ISPT_PTU / xDias31
                        ' The 31 and 31A blocks accumulate into ISPT_31, which starts at zero, so
                        ' both contributions add up.
                        ISPT_31 = ISPT_31 + ImporteBase * ISPT_Tasa
                    Else
                        ISPT_31 = ISPT_31 + 0
                    End If
                Else
                    ISPT_31 = ISPT_31 + 0
                End If

                If xCONCEPTOS.Item("31A").Reglamento = 86 Then
                    ' Same derivation as the 31 block, with the full 31A total as base.
                    ImporteBase = xCONCEPTOS.Item("31A").Total

                    xDias31 = ImporteBase / 365 * 30.4

                    'Proporcional => para el ISPT_Prima 
                    ImporteISPT_prima = xSueldoMensual + xDias31

                    xIMPUESTOS_PRIMA.CalculoReglamento113SinSubsEmp_(ImporteISPT_prima)

                    'Impuesto Proporcional
                    ISPT_PTU = xIMPUESTOS_PRIMA.ISPT - xIMPUESTOS.ISPT

                    If xDias31 <> 0 Then
                        ISPT_Tasa = ISPT_PTU / xDias31
                        ISPT_31 = ISPT_31 + ImporteBase * ISPT_Tasa
                    Else
                        ISPT_31 = ISPT_31 + 0
                    End If
                Else
                    ISPT_31 = ISPT_31 + 0
                End If

                ' Adds both tax parts. The clamp that follows keeps 51B from going negative when a
                ' block produced a negative amount.
                xCONCEPTOS.Item("51B").Total = ISPT_31 + ISPT_31A
                If xCONCEPTOS.Item("51B").Total < 0 Then xCONCEPTOS.Item("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51C either from its captures or as PGR3's total times an effective tax
    ''' rate, taken from a month's salary at the worker's daily salary. mSALDOS is not read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim xDias As Integer
        Dim xSueldo_Mensual As Double
        Dim xImporte As Double
        Dim TasaISPT As Double = 0

        Dim xIMPUESTOS As New CLS_IMPUESTOS
        Try

            ' The variable refers to the collection's item, so assigning its Total updates concept
            ' 51C in mCONCEPTOS.
            Dim xCONCEPTO51 As CLS_CONCEPTO = mCONCEPTOS.Item("51C")
            If xCONCEPTO51.Capturado Then
                If xCONCEPTO51.Cap1 <> 0 Then
                    xCONCEPTO51.Total = xCONCEPTO51.Cap1
                ElseIf xCONCEPTO51.Cap2 <> 0 Then
                    xCONCEPTO51.Total = xCONCEPTO51.Cap2
                ElseIf xCONCEPTO51.Cap3 <> 0 Then
                    xCONCEPTO51.Total = xCONCEPTO51.Cap3
                Else
                    ' A captured 51C with all three captures at zero is set to zero explicitly.
                    xCONCEPTO51.Total = 0
                End If
            Else
                ' Uses the real number of days in the month of FechaInicial (28 to 31), not a
                ' fixed 30.
                xDias = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                xSueldo_Mensual = mTRABAJADOR.SueldoDiario * xDias
                ' Uses CalculoReglamento113_ rather than the SinSubsEmp_ variant used for 51B.
                xIMPUESTOS.CalculoReglamento113_(xSueldo_Mensual)
                ' Example: a daily salary of 100 over a 31-day month gives 3100. An ISPT of 310
                ' gives a rate of 0.1, so a PGR3 total of 2000 yields 200 for 51C. PGR3 must be
                ' computed before this runs.
                TasaISPT = (xIMPUESTOS.ISPT / xSueldo_Mensual)
                xImporte = mCONCEPTOS.Item("PGR3").Total * TasaISPT
                xCONCEPTO51.Total = xImporte
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Clave"

    ''' <summary>
    ''' DAGU is set only from its captured Cap1; without a capture its total is unchanged.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then .Item("DAGU").Total = .Item("DAGU").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DPTU likewise takes its captured Cap1 as total and is otherwise left alone.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then .Item("DPTU").Total = .Item("DPTU").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the days of type F for the worker in gdtFALTAS within the cut window, unless a value
    ''' was captured. Overridable, so a derived class may replace the counting.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xDiasFaltas = 0
                        Dim xSQL As String
                        Dim Fecha1 As Date
                        Dim Fecha2 As Date

                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' When PagoVigencia is anything but "NO", nothing is computed and both
                            ' Cap1 and Total keep their previous values.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Obtiene la Fecha de corte
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Fecha1 = .FechaCorteInicial
                                    Fecha2 = .FechaCorteFinal
                                Else
                                    Fecha1 = .FechaInicial
                                    Fecha2 = .FechaFinal
                                End If
                                'Obtenemos la Fecha de ingreso, si es mayor que la fecha de corte
                                If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then
                                    Fecha1 = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' Quotes in the worker key are doubled so they stay inside the
                                ' filter's string literal. Both ends of the date range are
                                ' inclusive.
                                xSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " &
                                            "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='F')"

                                ' The number of matching rows becomes the day count, so each row
                                ' counts as one day.
                                xDiasFaltas = gdtFALTAS.Select(xSQL).Length
                                ' For ClaveTipoNomina "1" the count is capped at 6. Example: 8
                                ' matching rows give 6; other nomina types keep 8.
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (xDiasFaltas > 6) Then
                                    xDiasFaltas = 6
                                End If
                                ' The count is also stored in Cap1, so code that reads Cap1 later
                                ' sees the computed value and not a capture.
                                mCONCEPTOS.Item("DIASF").Cap1 = xDiasFaltas
                                mCONCEPTOS.Item("DIASF").Total = xDiasFaltas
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
    ''' Counts rows of type PP in gdtAUSENTISMOSc. Unlike the other day counts here, it ignores
    ''' PagoVigencia and applies no cap of 6, so it runs whenever DPXP is not captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xDiasPermisos = 0
                        Dim xSQL As String
                        Dim Fecha1 As Date
                        Dim Fecha2 As Date

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            'Obtiene la Fecha de corte
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Fecha1 = .FechaCorteInicial
                                Fecha2 = .FechaCorteFinal
                            Else
                                Fecha1 = .FechaInicial
                                Fecha2 = .FechaFinal
                            End If
                            'Obtenemos la Fecha de ingreso, si es mayor que la fecha de corte
                            If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then
                                Fecha1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            xSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " &
                                        "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            ' Each matching row adds one day; the count goes into both Cap1 and
                            ' Total.
                            xDiasPermisos = gdtAUSENTISMOSc.Select(xSQL).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = xDiasPermisos
                            mCONCEPTOS.Item("DPXP").Total = xDiasPermisos
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows of type I, classification E, in gdtINCAPACIDADES. This table uses
    ''' CLAVE_TRABAJADOR and FECHA columns, and its window follows TipoCorteIncapacidades instead of
    ''' TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xDiasIncapacidad = 0
                        Dim xSQL As String
                        Dim Fecha1 As Date
                        Dim Fecha2 As Date

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Obtiene la Fecha de corte
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    Fecha1 = .FechaCorteInicial
                                    Fecha2 = .FechaCorteFinal
                                Else
                                    Fecha1 = .FechaInicial
                                    Fecha2 = .FechaFinal
                                End If
                                'Obtenemos la Fecha de ingreso, si es mayor que la fecha de corte
                                If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then
                                    Fecha1 = mTRABAJADOR.FechaUltimoMov
                                End If
                                xSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " &
                                            "FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                ' Each matching row is one day; the same cap of 6 for
                                ' ClaveTipoNomina "1" follows.
                                xDiasIncapacidad = gdtINCAPACIDADES.Select(xSQL).Length
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (xDiasIncapacidad > 6) Then
                                    xDiasIncapacidad = 6
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = xDiasIncapacidad
                                mCONCEPTOS.Item("DINCAP").Total = xDiasIncapacidad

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
    ''' Same counting as DINCAP, but for classification M, stored in DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xDiasIncapacidad = 0
                        Dim xSQL As String
                        Dim Fecha1 As Date
                        Dim Fecha2 As Date

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Obtiene la Fecha de corte
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    Fecha1 = .FechaCorteInicial
                                    Fecha2 = .FechaCorteFinal
                                Else
                                    Fecha1 = .FechaInicial
                                    Fecha2 = .FechaFinal
                                End If
                                'Obtenemos la Fecha de ingreso, si es mayor que la fecha de corte
                                If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then
                                    Fecha1 = mTRABAJADOR.FechaUltimoMov
                                End If
                                xSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " &
                                            "FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                ' The row count, capped at 6 for nomina type "1", is written to
                                ' both Cap1 and Total of DIASM.
                                xDiasIncapacidad = gdtINCAPACIDADES.Select(xSQL).Length
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (xDiasIncapacidad > 6) Then
                                    xDiasIncapacidad = 6
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = xDiasIncapacidad
                                mCONCEPTOS.Item("DIASM").Total = xDiasIncapacidad
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting as DINCAP for classification T, stored in DIAST; skipped entirely unless
    ''' PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xDiasIncapacidad = 0
                        Dim xSQL As String
                        Dim Fecha1 As Date
                        Dim Fecha2 As Date

                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Obtiene la Fecha de corte
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    Fecha1 = .FechaCorteInicial
                                    Fecha2 = .FechaCorteFinal
                                Else
                                    Fecha1 = .FechaInicial
                                    Fecha2 = .FechaFinal
                                End If
                                'Obtenemos la Fecha de ingreso, si es mayor que la fecha de corte
                                If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then
                                    Fecha1 = mTRABAJADOR.FechaUltimoMov
                                End If

                                xSQL = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " &
                                            "FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                ' The window start may already have been moved to the last
                                ' movement date, so a worker who moved mid-window counts fewer
                                ' days.
                                xDiasIncapacidad = gdtINCAPACIDADES.Select(xSQL).Length
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (xDiasIncapacidad > 6) Then
                                    xDiasIncapacidad = 6
                                End If
                                mCONCEPTOS.Item("DIAST").Cap1 = xDiasIncapacidad
                                mCONCEPTOS.Item("DIAST").Total = xDiasIncapacidad
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type O in gdtFALTAS, with the same window, movement-date adjustment and cap
    ''' as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xDiasPermisos = 0
                        Dim xSQL As String
                        Dim Fecha1 As Date
                        Dim Fecha2 As Date

                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Obtiene la Fecha de corte
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Fecha1 = .FechaCorteInicial
                                    Fecha2 = .FechaCorteFinal
                                Else
                                    Fecha1 = .FechaInicial
                                    Fecha2 = .FechaFinal
                                End If
                                'Obtenemos la Fecha de ingreso, si es mayor que la fecha de corte
                                If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then
                                    Fecha1 = mTRABAJADOR.FechaUltimoMov
                                End If

                                xSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " &
                                            "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='O')"
                                ' The filter differs from DIASF only in the tipo value, so both
                                ' read the same table with the same columns.
                                xDiasPermisos = gdtFALTAS.Select(xSQL).Length
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (xDiasPermisos > 6) Then
                                    xDiasPermisos = 6
                                End If
                                mCONCEPTOS.Item("DIASO").Cap1 = xDiasPermisos
                                mCONCEPTOS.Item("DIASO").Total = xDiasPermisos
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type P in gdtFALTAS for DIASP, under the same rules as DIASF and DIASO.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim xDiasPermisos = 0
                        Dim xSQL As String
                        Dim Fecha1 As Date
                        Dim Fecha2 As Date

                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Obtiene la Fecha de corte
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Fecha1 = .FechaCorteInicial
                                    Fecha2 = .FechaCorteFinal
                                Else
                                    Fecha1 = .FechaInicial
                                    Fecha2 = .FechaFinal
                                End If
                                'Obtenemos la Fecha de ingreso, si es mayor que la fecha de corte
                                If (mTRABAJADOR.FechaUltimoMov >= Fecha1) And (mTRABAJADOR.FechaUltimoMov <= Fecha2) Then
                                    Fecha1 = mTRABAJADOR.FechaUltimoMov
                                End If

                                xSQL = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " &
                                            "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and (tipo ='P')"
                                ' The number of rows, capped at 6 for ClaveTipoNomina "1", becomes
                                ' the day count stored in Cap1 and Total.
                                xDiasPermisos = gdtFALTAS.Select(xSQL).Length
                                If (mTRABAJADOR.ClaveTipoNomina.Trim = "1") And (xDiasPermisos > 6) Then
                                    xDiasPermisos = 6
                                End If
                                mCONCEPTOS.Item("DIASP").Cap1 = xDiasPermisos
                                mCONCEPTOS.Item("DIASP").Total = xDiasPermisos
                            End If
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

#End Region


End Class
End Namespace
