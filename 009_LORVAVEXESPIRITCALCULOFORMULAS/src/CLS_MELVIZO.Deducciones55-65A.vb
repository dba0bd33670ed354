' Computes payroll deductions for concept keys 55 through 65A, one worker and period at a time, by
' writing each result into the Total (and for some keys the Saldo) of the matching entry in the
' concept collection. The methods do not return a value; callers read the outcome from the
' collection. Most methods share one pattern: a manually captured value (Cap1, Cap2 or Cap3) wins,
' otherwise the amount is derived from global parameters in gPARAMS02, from global DataTables,
' from loan balances or from totals of other concepts such as PERC, 45, DVAC, DPEND and DVIG.
' Those other totals must already be computed, and 56 must run before 56B, which reads its Total.
' Any exception is shown in a MessageBox and the Total keeps whatever value it had.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_MELVIZO
    Implements I_FORMULARIO

#Region " CONCEPTOS VARIABLES DE PERCEPCIONES Y DEDUCCIONES. "
#Region " CLAVES NIVEL 50 \ 200 "

    ''' <summary>
    ''' A captured value is copied from Cap1 as is; otherwise the total comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, fed with the PERC, 51, 51A, 52 and NOGR totals, so
    ''' those concepts must be computed first. Inside the nested With blocks, .TipoNomina and .Clave
    ''' bind to the innermost one, mPERIODO.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado = True Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' The basic kardex is loaded only on this path, never for a captured
                            ' amount.
                            mTRABAJADOR.LoadKardexBasico()
                            'CALCULO BXXI
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, .Clave, mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total, _
                                                      mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, _
                                                      0, 0, 0, 0, 0, 0, _
                                                      mCONCEPTOS.Item("NOGR").Total)

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    '/* Los calculos de Infonavit para este Método Melvizo se hacen por semana o quincena *
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Counts the days of the calendar month holding FechaInicial (29 for a
                        ' leap February); only the TipoCredito 2 formula uses it.
                        Dim rDIAS_PERIODO As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Vacation (DVAC) and DPXP days are subtracted here, but every formula
                        ' below adds them back together with DPEND, so the effective day count is
                        ' DiasTrabajados plus DPEND: with 7 worked, 2 DVAC, 0 DPXP and 1 DPEND, 5
                        ' + 1 + 2 + 0 = 8.
                        Dim nDIAS_TRABAJADOS As Double = (mTRABAJADOR.DiasTrabajados - (mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total))
                        ' Busco si descuento infonavit o No
                        If mCONCEPTOS.Item("56").Capturado = True Then
                            mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap1
                        ElseIf mTRABAJADOR.Tipo_mov_infonavit = 1 Then ' NO DESCONTARLE INFONAVIT ( PAUSA )

                            mCONCEPTOS.Item("56").Total = 0
                        Else ' HACER EL CALCULO DE SU DESCUENTO BASADO EN FALTAS (INCAPACIDADES )
                            'logica de MELVIZO para calcular el descuento por Crédito infonavit
                            Dim rSBC As Double
                            Dim Dia_inicio_credito As Double
                            Dim STRfiltro02 As String
                            Dim rFAL_CRED As Double
                            Dim rFALTAS As Double
                            'Busco faltas por el periodo correspondiente
                            STRfiltro02 = "(cve146='" & mTRABAJADOR.Clave & "')" & " and " _
                                                                            & "(fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " _
                                                                            & "fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " _
                                                                            & "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            ' Counts this worker's rows in gdtFALTAS dated within the cut-off
                            ' range, inclusive at both ends, whose tipo is F, S, P or X.
                            rFALTAS = gdtFALTAS.Select(STRfiltro02).Length

                            'Buscar faltas injustificadas y vacaciones alimentos
                            Dim rFIV_COMIDA As Double
                            Dim STRfiltro03 As String

                            STRfiltro03 = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "')" & " and " _
                                                 & "(fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " _
                                                 & "fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"

                            ' Counts this worker's rows in gdtINCAPACIDADES within the same
                            ' cut-off range.
                            rFIV_COMIDA = gdtINCAPACIDADES.Select(STRfiltro03).Length
                            'Buscamos si fue baja
                            Dim BajaInfo As Boolean
                            ' True only when the last movement is A or R and its date falls inside
                            ' FechaInicial to FechaFinal, inclusive.
                            BajaInfo = (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal)

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                ' Credits granted on or before the cutoff in this literal look
                                ' their percentage up in a range table; later ones use
                                ' ValorCredito directly as the percentage.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                    Dim VSM As Double
                                    Dim NVeces As Double
                                    Dim drDESCUENTO As DataRow()
                                    ' The daily base is UMA_Diario when concept 56 is flagged
                                    ' AplicaUma = "SI", else SalarioMinimoDf.
                                    VSM = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Expresses the integrated wage as a multiple of that base:
                                    ' SueldoIntegrado 500 over a base of 100 gives 5.
                                    NVeces = mTRABAJADOR.SueldoIntegrado / VSM
                                    ' Picks the row whose range holds NVeces, lower bound
                                    ' exclusive and upper inclusive, so 5 matches a 4 to 5 row but
                                    ' not a 5 to 6 row.
                                    drDESCUENTO = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & NVeces & " AND Rango_superior >= " & NVeces)
                                    ' With no matching row rFAL_CRED stays 0 and the deduction
                                    ' works out to 0.
                                    If drDESCUENTO.Length > 0 Then
                                        ' Only ValorCredito 20, 25 or 30 selects a column of the
                                        ' table row; any other value is used as the percentage
                                        ' itself.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            rFAL_CRED = drDESCUENTO(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            rFAL_CRED = drDESCUENTO(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            rFAL_CRED = drDESCUENTO(0)("30%")
                                        Else
                                            rFAL_CRED = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                    ' Percentage of the integrated wage times days: 20 percent,
                                    ' SueldoIntegrado 500 and 8 days give 20 × 500 × 8 / 100 =
                                    ' 800.
                                    mCONCEPTOS.Item("56").Total = rFAL_CRED * (mTRABAJADOR.SueldoIntegrado * (nDIAS_TRABAJADOS + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)) / 100
                                Else
                                    ' Same formula with ValorCredito as the percentage: 25 × 400 ×
                                    ' 7 / 100 = 700.
                                    mCONCEPTOS.Item("56").Total = mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (nDIAS_TRABAJADOS + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)) / 100
                                End If
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' ValorCredito is treated as a monthly amount spread over the
                                ' month's days: 3000 / 30 × 8 = 800.
                                mCONCEPTOS.Item("56").Total = mTRABAJADOR.ValorCredito / rDIAS_PERIODO * (nDIAS_TRABAJADOS + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' A positive FactorSubcidio replaces the UMA or minimum wage as
                                ' the daily base.
                                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio > 0 Then
                                    Dim FactorSBC As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio
                                    ' ValorCredito × 2 spans a bimester and is divided by its
                                    ' days: factor 100, ValorCredito 30, Dias_Bim 61 and 8 days
                                    ' give 100 × 30 × 2 / 61 × 8 ≈ 786.89. A zero Dias_Bim yields
                                    ' an infinite Double rather than an exception.
                                    mCONCEPTOS.Item("56").Total = (FactorSBC * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * (nDIAS_TRABAJADOS + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                                Else
                                    rSBC = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    Dia_inicio_credito = DiasBimestre_(mPERIODO.FechaInicial)
                                    ' Same bimester formula with the UMA or minimum wage as the
                                    ' base instead of the factor.
                                    mCONCEPTOS.Item("56").Total = (rSBC * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * (nDIAS_TRABAJADOS + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                                End If
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' After an error Total keeps its earlier value, so a stale amount from a previous
            ' calculation can remain.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 whether or not the concept is flagged as
    ''' captured; when all three are zero, Total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Charges the housing insurance premium only while concept 56 has a nonzero Total, so 56 must
    ''' be calculated first. Captured amounts use the first nonzero Cap, falling back to Cap1, which
    ''' then yields 0.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        If .Item("56B").Capturado = True Then
                            If .Item("56B").Cap1 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap1
                            ElseIf .Item("56B").Cap2 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap2
                            ElseIf .Item("56B").Cap3 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap3
                            Else
                                .Item("56B").Total = .Item("56B").Cap1
                            End If
                        Else
                            ' At the start of a bimester the whole PolizaSeguroInfonavit amount is
                            ' charged.
                            If mPERIODO.IsBimestreInicio Then
                                .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit()
                            Else
                                ' Later in the bimester only the part not yet collected is
                                ' charged: a premium of 15 with 5 already accumulated in mANUALES
                                ' gives 10; with nothing accumulated the full 15.
                                If mANUALES.Item("56B").AcumuladoBimestral = 0 Then
                                    .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit()
                                Else
                                    .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("56B").AcumuladoBimestral
                                End If
                            End If
                        End If
                    Else
                        .Item("56B").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured concept the first nonzero Cap is used (all zero leaves Total unchanged);
    ''' otherwise the deduction is rebuilt from every loan balance keyed "57".
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim SALDO As CLS_SALDOS
            Dim SALDO_ACT As Double

            With mCONCEPTOS
                If .Item("57").Capturado Then
                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    ' Reset first, so a missing balance collection or no "57" entries yields 0;
                    ' Saldo is written only when an entry exists.
                    .Item("57").Total = 0
                    If mSALDOS IsNot Nothing Then
                        Dim SALDO_TOT As Double = 0
                        For Each SALDO In mSALDOS
                            If SALDO.ClaveConcepto = "57" Then
                                SALDO_ACT = SALDO.Saldo - SALDO.Descuento
                                ' Charges the scheduled Descuento while it leaves a positive
                                ' balance, otherwise just what remains: entries (Saldo 1000,
                                ' Descuento 300) and (Saldo 200, Descuento 300) charge 300 + 200 =
                                ' 500 and leave a Saldo of 700 + 0 = 700.
                                .Item("57").Total += IIf(SALDO_ACT > 0, SALDO.Descuento, SALDO.Saldo)
                                ' Total and Saldo both sum every "57" entry.
                                SALDO_TOT += IIf(SALDO_ACT > 0, SALDO_ACT, 0)
                                .Item("57").Saldo = SALDO_TOT
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 (or 0) wins; otherwise workers of type SA or SB pay CuotaSindicalMonto and
    ''' other workers keep their existing Total. A null TipoTrabajador raises an error that is
    ''' caught and shown.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado = True Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                'No se le hara descuento si no hubiera trcc. gravables
                If (.Item("PERC").Total - .Item("45").Total) = 0 Then .Item("58").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 (or 0) wins; otherwise the union registration fee applies to SA or SB
    ''' workers whose last movement is A (any case) and who either moved within the period dates,
    ''' inclusive, or have DPEND days. In all other cases Total is left unchanged.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado = True Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                ElseIf (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And
                    (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And
                    ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or .Item("DPEND").Total > 0) Then
                    .Item("58A").Total = gPARAMS02.InscripcionSindical()
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts a meals charge of 20 percent of the daily UMA or minimum wage per day, only when
    ''' DescuentoComedor is on and the daily wage exceeds a limit; a captured Cap1 (or 0) overrides
    ''' it, and otherwise Total is left unchanged.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim rDia_comida As Double
            Dim Dia_Laborados As Double
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        '* Número de días de vales de comida *
                        Dia_Laborados = If(mCONCEPTOS.Item("50").Capturado = True, mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DVAC").Total, mCONCEPTOS.Item("DVIG").Total)
                        Dim rFaltas As Double = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)

                        '* Cálculo para determinar el salario mínimo diario *
                        Dim rSMD As Double = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' Limit = rSMD × 0.2 / 8.33 × 100: with rSMD 100 it is 20 / 8.33 × 100 ≈
                        ' 240.10, so a daily wage of 240 is not charged.
                        Dim rLimite As Double = rSMD * 0.2 / 8.33 * 100

                        If mCONCEPTOS.Item("59").Capturado = True Then
                            If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                                mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                            Else
                                mCONCEPTOS.Item("59").Total = 0
                                'La asignación de valor a saldo de concepto, se hace dentro de la rutina que abre el formulario normal
                                'y el formulario para personal protegido
                            End If
                        ElseIf mTRABAJADOR.SueldoDiario > rLimite AndAlso gPARAMS02.DescuentoComedor = True Then
                            Dim rELDIAS As Double = Dia_Laborados + mCONCEPTOS.Item("DPEND").Total
                            ' With rSMD 100, 6 days and 1 DPEND day the charge is 100 × 0.2 × 7 =
                            ' 140.
                            mCONCEPTOS.Item("59").Total = rSMD * 0.2 * rELDIAS
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured amounts use the first nonzero Cap (all zero leaves Total unchanged); otherwise SA
    ''' or SB workers get SeguroVidaSindicato and all others 0.
    ''' </summary>
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                    .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    .Item("60").Total = 0
                End If
                'No se le hara descuento si no hubiera trcc. gravables
                If (.Item("PERC").Total - .Item("45").Total) = 0 Then .Item("60").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2, Cap3 with no check of Capturado; all zero leaves Total
    ''' unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero Cap rule: Cap1 0, Cap2 50 gives 50; all zero keeps the previous Total.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero Cap rule, applied without checking Capturado.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 counts here, regardless of Capturado; mSALDOS is not read.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("62").Cap1 <> 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Built like concept 57, but Saldo is overwritten for each "63" entry, so with several entries
    ''' it holds only the last one's remaining balance: entries leaving 700 and then -100 end with
    ''' Saldo 0 while Total adds 300 + 200.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim SALDO As CLS_SALDOS
            Dim SALDO_ACT As Double

            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    If .Item("63").Cap1 <> 0 Then
                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                Else
                    .Item("63").Total = 0
                    If mSALDOS IsNot Nothing Then
                        For Each SALDO In mSALDOS
                            If SALDO.ClaveConcepto = "63" Then
                                SALDO_ACT = SALDO.Saldo - SALDO.Descuento
                                .Item("63").Total += IIf(SALDO_ACT > 0, SALDO.Descuento, SALDO.Saldo)
                                .Item("63").Saldo = IIf(SALDO_ACT > 0, SALDO_ACT, 0)
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept is set (Cap1 or 0); otherwise Total is left unchanged, and mSALDOS
    ''' and mANUALES are not read.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("64").Capturado = True Then
                    If .Item("64").Cap1 <> 0 Then
                        .Item("64").Total = .Item("64").Cap1
                    Else
                        .Item("64").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as concept 64: a captured Cap1 or 0, otherwise no change.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado = True Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For a captured concept Cap1 is a daily rate times the DVIG days (50 × 15 = 750), while Cap2
    ''' and Cap3 are fixed amounts; otherwise the rent is charged only to workers with a nonblank
    ''' Referencia.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("65").Capturado = True Then
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1 * mCONCEPTOS.Item("DVIG").Total
                            ElseIf mCONCEPTOS.Item("65").Cap2 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap2
                            ElseIf mCONCEPTOS.Item("65").Cap3 <> 0 Then
                                mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap3
                            Else
                                mCONCEPTOS.Item("65").Total = 0
                            End If
                        Else
                            Dim rSMD As Double = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If mTRABAJADOR.Referencia.Trim <> "" Then

                                '* Calcula renta de acuerdo a las cuotas de las empresas proveedoras  *
                                mCONCEPTOS.Item("65").Total = (rSMD * 0.2 * .Dias)
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept is set (Cap1 or 0); mSALDOS is not read and an uncaptured Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

#End Region
#End Region
End Class
