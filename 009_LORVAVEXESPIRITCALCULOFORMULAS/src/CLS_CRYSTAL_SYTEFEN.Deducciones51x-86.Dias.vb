' Computes payroll deduction concepts and a few day-count concepts for one worker and one period,
' and writes each result into the Total of the concept with that code in the mCONCEPTOS
' collection. Each method uses a captured value first (Capturado with Cap1, Cap2 or Cap3). Only
' when nothing is captured does it derive the amount from worker fields, period dates, the global
' parameters in gPARAMS02, and the shared tables gdtFALTAS, gdtINCAPACIDADES and
' gdtDESCUENTOsINFONAVIT. Several methods read the totals of other concepts, so the caller must
' compute those first: 55 needs 51, 51B and 51C, and 66 needs 56. Each method catches its own
' exceptions and shows them in a message box, so a failure leaves the concept as far as it got.
' Option Strict Off lets IIf results and DataRow items be assigned to Double without casts.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports CRYSTAL_CLS
Imports LORVAVEX.INTERFACE
Imports LORVAVEX.ESPIRIT.COMUN
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System
Imports System.Net.Mail
Imports System.Data.SqlClient

Partial Public Class CLS_CRYSTAL_SYTEFEN : Implements I_FORMULARIO

#Region "Conceptos : DE"


    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' A captured amount is used as it stands; otherwise the alimony is
                        ' delegated to CLS_CONCEPTO.CalculaPensionAlimenticia with the period's
                        ' perceptions, taxable base and tax totals.
                        If .Item("55").Capturado = True Then
                            .Item("55").Total = .Item("55").Cap1
                        Else
                            ' The taxable-tax base is the sum of concepts 51, 51B and 51C, so
                            ' those three must already be calculated for this worker before this
                            ' method runs.
                            Dim mGrav As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                            mTRABAJADOR.LoadKardexBasico() 'necesario cargar la información

                            ' The six zero arguments are passed as fixed values; NOGR, 51A and 52
                            ' totals come straight from the collection, and the whole result goes
                            ' into Total of concept 56.
                            .Item("55").Total =
                            CLS_CONCEPTO.CalculaPensionAlimenticia(
                                mTRABAJADOR.ClaveCompania,
                                mTRABAJADOR.Clave,
                                mPERIODO.TipoNomina,
                                mPERIODO.Clave,
                                mCONCEPTOS.Item("PERC").Total,
                                mGrav,
                                mCONCEPTOS.Item("51A").Total,
                                mCONCEPTOS.Item("52").Total,
                                0,
                                0,
                                0,
                                0,
                                0,
                                0,
                                mCONCEPTOS.Item("NOGR").Total)

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Infonavit housing-credit discount (concept 56) by credit type: 1 and 4 as a
    ''' percentage of the integrated salary, 2 as a fixed monthly amount, and 3 as a multiple of the
    ''' UMA or minimum wage spread over the bimester.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '----------------------------------------------------------------------------------------------
        'Vivienda : Infonavit : INBAL
        '----------------------------------------------------------------------------------------------
        Try

            Dim mSALARIO As Double = 0.0#
            Dim mVALOR_CUOTAS_NO_ENTREGADAS As Double = 0.0#
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mPORCENTAJE As Double = 0.0#
            Dim mPeriodo2 As CLS_PERIODO
            Dim mDIAS As Double
            Dim mDIAS_MES As Double
            Dim mUMA As Double
            Dim mValorUma As Double
            Dim ArregloCreditos As DataRow()
            Dim mValor As Double
            Dim mFiltro As String
            Dim mRegistros As DataRow()
            Dim mFaltas As Integer

            ' mDIAS and mDIAS_MES are the two inputs every credit type scales by: days charged in
            ' this period and days in the month.
            mPeriodo2 = mPERIODO
            With mTRABAJADOR
                ' Category "C" always uses a 30-day month; any other category uses the real length
                ' of the month in which the period starts, for example 28 for a February start.
                mDIAS_MES = IIf(.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(mPeriodo2.FechaInicial.Year, mPeriodo2.FechaInicial.Month))
                If gPARAMS02.PagoConfianza = True Then : mDIAS = 15 : Else : mDIAS = 16 : End If
                If gPARAMS02.PagoSindical = True Then : mDIAS = 16 : Else : mDIAS = 15 : End If
            End With
            With mCONCEPTOS
                mCONCEPTO = .Item("56")

                ' Order of precedence: a captured amount wins, then movement type 1 forces a zero
                ' discount, and only credit types 1 to 4 are calculated; any other type leaves
                ' Total unchanged.
                If mCONCEPTO.Capturado = True Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    mCONCEPTO.Total = 0
                ElseIf ((mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 2) Or (mTRABAJADOR.TipoCredito = 3) Or (mTRABAJADOR.TipoCredito = 4)) Then
                    ' In proportional mode, the days charged start from the worker's
                    ' DiasCalculoInfonavit and lose one day for each absence or incapacity record
                    ' dated from the credit start through the period end.
                    If mTRABAJADOR.InfonavitProporcional = True Then
                        mDIAS = mTRABAJADOR.DiasCalculoInfonavit
                        ' Absence types F, O, P, R and S are counted from gdtFALTAS for this
                        ' worker, with dates formatted day/month/year inside the filter string.
                        mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPeriodo2.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        mRegistros = gdtFALTAS.Select(mFiltro)
                        mFaltas = mRegistros.Length

                        ' Incapacities of types I, M and T from gdtINCAPACIDADES are added to the
                        ' same count, because both reduce the days on which the discount applies.
                        mFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPeriodo2.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        mRegistros = gdtINCAPACIDADES.Select(mFiltro)
                        mFaltas += mRegistros.Length
                        ' Example: 15 base days with 2 absences and 1 incapacity gives 12 days;
                        ' the result is floored at 0 so that a period full of absences cannot
                        ' produce a negative discount.
                        mDIAS -= mFaltas
                        If mDIAS <= 0 Then mDIAS = 0
                    Else
                        ' In non-proportional mode, the days charged are the sum of the paid,
                        ' vacation, DIASC, pending and SEPD day concepts already computed for this
                        ' period.
                        mDIAS = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                        mDIAS += mFaltas
                    End If

                    ' Types 1 and 4 are percentage credits. For credits granted up to the cut-off
                    ' date, the percentage is looked up in the discount table by the salary
                    ' expressed in UMA or minimum wages; later credits use ValorCredito directly
                    ' as the percentage.
                    If ((mTRABAJADOR.TipoCredito = 1) Or (mTRABAJADOR.TipoCredito = 4)) Then
                        If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                            mValorUma = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The integrated daily salary divided by the daily UMA, or by the
                            ' minimum wage when AplicaUma is not "SI", gives the number of wage
                            ' multiples. That number selects the table row whose lower bound is
                            ' exclusive and whose upper bound is inclusive.
                            mUMA = mTRABAJADOR.SueldoIntegrado / mValorUma
                            ArregloCreditos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mUMA & " AND Rango_superior >= " & mUMA)
                            If ArregloCreditos.Length > 0 Then
                                ' Only ValorCredito values of exactly 20, 25 or 30 are translated
                                ' through the matching table column; any other value is taken as
                                ' the percentage itself. If no table row matches, mPORCENTAJE
                                ' stays 0.
                                If mTRABAJADOR.ValorCredito = 20.0 Then
                                    mPORCENTAJE = ArregloCreditos(0).Item("20%")
                                ElseIf mTRABAJADOR.ValorCredito = 25.0 Then
                                    mPORCENTAJE = ArregloCreditos(0).Item("25%")
                                ElseIf mTRABAJADOR.ValorCredito = 30.0 Then
                                    mPORCENTAJE = ArregloCreditos(0).Item("30%")
                                Else
                                    mPORCENTAJE = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            mPORCENTAJE = mTRABAJADOR.ValorCredito
                        End If

                        ' Example: a 20 percent rate, an integrated salary of 500 and 15 days
                        ' gives 20 × (500 × 15) / 100 = 1500.
                        mConcepto.Total = (mPORCENTAJE * (mTRABAJADOR.SueldoIntegrado * mDIAS) / 100)
                        mSALARIO = mTRABAJADOR.SueldoIntegrado
                        mVALOR_CUOTAS_NO_ENTREGADAS = mPORCENTAJE / 100
                    ElseIf (mTRABAJADOR.TipoCredito = 2) Then
                        ' Type 2 is a fixed monthly amount prorated by day. Example: 3000 per
                        ' month in a 30-day month over 15 days gives 3000 / 30 × 15 = 1500.
                        mConcepto.Total = ((mTRABAJADOR.ValorCredito / mDIAS_MES) * mDIAS)
                        mVALOR_CUOTAS_NO_ENTREGADAS = (mTRABAJADOR.ValorCredito / 30)
                    ElseIf (mTRABAJADOR.TipoCredito = 3) Then

                        ' Type 3 multiplies ValorCredito by a daily base, doubles it to cover the
                        ' two months of a bimester, divides by the bimester's days and charges the
                        ' period's days. When FactorSubcidio is positive it replaces the UMA or
                        ' minimum wage as that base.
                        If gPARAMS02.FactorSubcidio > 0 Then
                            mValor = gPARAMS02.FactorSubcidio
                            mConcepto.Total = (((mValor * mTRABAJADOR.ValorCredito) * 2) / mPERIODO.Dias_Bim) * mDIAS
                        Else
                            mSALARIO = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: a daily base of 100, a credit value of 10, 60 bimester days
                            ' and 15 period days gives 100 × 10 × 2 / 60 × 15 = 500.
                            mConcepto.Total = ((((mSALARIO * mTRABAJADOR.ValorCredito) * 2) / mPERIODO.Dias_Bim) * mDIAS)
                            mVALOR_CUOTAS_NO_ENTREGADAS = ((mSALARIO * mTRABAJADOR.ValorCredito) / 30)
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Concept 56A is only ever a captured amount; when it is not captured, its Total
                ' is left as it stands.
                If .Item("56A").Capturado = True Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        '----------------------------------------------------------------------------------------------
        'Sindicato : Cuota Sindical 
        '----------------------------------------------------------------------------------------------
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured amount wins; otherwise a fixed monthly fee is applied first, and
                    ' a positive percentage parameter then overrides that fee. If neither
                    ' parameter is positive, Total keeps its previous value.
                    If .Item("58").Capturado = True Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        Dim mDias As Double
                        If gPARAMS02.CuotaSindicalMonto > 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If

                        If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                            ' The days charged are the valid days plus SEPD minus absences.
                            ' Example: 15 + 0 − 1 = 14 days at a daily salary of 200 with a rate
                            ' of 0.01 gives 28. The rate parameter is used as a fraction, not
                            ' divided by 100.
                            mDias = .Item("DVIG").Total + .Item("SEPD").Total - .Item("DAUS").Total
                            .Item("58").Total = (mDias * mTRABAJADOR.SueldoDiario) * gPARAMS02.CuotaSindicalPorcentaje
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '----------------------------------------------------------------------------------------------
        'Comedor : Costo Comida
        '----------------------------------------------------------------------------------------------
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Total is reset first so that a worker without a capture or a matching type
                    ' ends with a zero cafeteria charge instead of a stale value.
                    .Item("59").Total = 0
                    If .Item("59").Capturado = True Then
                        ' Cap1 is taken as an amount. Cap2 is multiplied by gPARAMS02.Alimentos,
                        ' so it acts as a count of meals at the configured unit price.
                        If .Item("59").Cap1 <> 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        ElseIf .Item("59").Cap2 <> 0 Then
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If
                    ElseIf InStr(",CAR,CES,CJM,", "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        .Item("59").Total = .Item("40").Total + .Item("41").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Life insurance is always set: a captured Cap1, otherwise the union amount
                    ' for category "S" and the confidence-staff amount for every other category.
                    .Item("60A").Total = 0
                    If .Item("60A").Capturado = True Then
                        .Item("60A").Total = .Item("60A").Cap1
                    ElseIf mTRABAJADOR.CategoriaFactor = "S" Then
                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        .Item("60A").Total = gPARAMS02.SeguroVidaConfianza
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Capturado = True Then
                        ' Cap1 is a number of days converted at the daily salary (3 days at 250
                        ' gives 750); Cap2 is a direct amount; with neither, the advance is 0.
                        ' Without a capture, Total is not touched.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1)
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        Else
                            .Item("61").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'capturado
        Try
            With mCONCEPTOS
                'Caja de ahorro.
                If .Item("63").Capturado = True Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'capturado
        Try
            With mCONCEPTOS
                ' Capture-only deduction: Total takes Cap1 when captured and is otherwise left
                ' unchanged.
                If .Item("65").Capturado = True Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        '----------------------------------------------------------------------------------------------
        'Vivienda : Seguro de Daños
        '----------------------------------------------------------------------------------------------
        Try

            With mPERIODO
                With mANUALES
                    With mCONCEPTOS
                        ' The damage-insurance charge only applies to workers with a nonzero
                        ' Infonavit discount in this period, so concept 56 must be calculated
                        ' before concept 66.
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If .Item("66").Capturado = True Then
                                .Item("66").Total = .Item("66").Cap1
                            Else
                                ' The bimester premium is spread across the periods of the
                                ' bimester until the accumulated amount reaches the policy value.
                                ' At the last period, the remainder is charged instead of an equal
                                ' share so that the bimester totals exactly the premium.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        ' Example: with a premium of 30 and 20 already
                                        ' accumulated, the bimester's last period charges 10.
                                        ' Earlier periods charge 30 / PeriodosBimestre, which is
                                        ' 7.5 with four periods.
                                        .Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit) - (mANUALES.Item("66").AcumuladoBimestral)
                                    Else
                                        .Item("66").Total = (gPARAMS02.PolizaSeguroInfonavit) / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    .Item("66").Total = 0
                                End If
                            End If
                        Else
                            .Item("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Capturado
            With mCONCEPTOS
                ' Capture-only: the responsibilities deduction is Cap1 when captured and otherwise
                ' keeps its current Total.
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Capturado
            With mCONCEPTOS
                ' Capture-only: the duplicate-badge charge is Cap1 when captured and otherwise
                ' unchanged.
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Capturado
            With mCONCEPTOS
                ' Capture-only: the voucher-card replacement charge is Cap1 when captured and
                ' otherwise unchanged.
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            'Capturado
            With mCONCEPTOS
                ' Capture-only: the payroll-card replacement charge is Cap1 when captured and
                ' otherwise unchanged.
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    '51x
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        ' Computes concept 51B, the tax on annual gratifications, by the article 86 method. Each
        ' gratification is turned into a monthly equivalent, the tax increase it causes on a
        ' month's salary gives an effective rate, and that rate is applied to the full
        ' gratification.
        Dim mIMPUESTO_1 As New CLS_IMPUESTOS
        Dim mIMPUESTO_2 As New CLS_IMPUESTOS
        Dim mDIF_IMPUESTOS As New CLS_IMPUESTOS
        Dim mISR_X_PTU As Double
        Dim mISR_X_AGUI As Double

        Dim mDIAS_MES As Integer

        Dim mSUELDO_POR_DIAS As Double
        Dim mFACTOR_ISR As Double
        Dim mGRAVADO As Double
        Dim mIMPUESTO As Double
        Dim mISR_AGUI As Double
        Dim mISR_PTU As Double
        Dim mGRATIFICACIONES_31A As Double
        Dim mGRATIFICACIONES_31 As Double

        Try

            With mCONCEPTOS
                mDIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' The monthly base is always 30 days of salary, regardless of the month length
                ' computed just above.
                mSUELDO_POR_DIAS = mTRABAJADOR.SueldoDiario * 30


                mISR_AGUI = 0
                mISR_PTU = 0

                ' mIMPUESTO_1 holds the tax on salary alone. Every later difference subtracts it,
                ' so only the extra tax caused by each gratification remains.
                mIMPUESTO_1.CalculoReglamento113SinSubsEmp_(mSUELDO_POR_DIAS)

                'calculo reglamento 51B
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'calculo reglamento como la PTU

                    If mCONCEPTOS.Item("08A").Reglamento = 86 Then
                        mGRATIFICACIONES_31A = mCONCEPTOS.Item("08A").Total
                        ' The monthly equivalent is the annual amount / 365 × 30.4. Example: 3650
                        ' gives 10 × 30.4 = 304, which is added to the monthly salary for the
                        ' second tax calculation.
                        mIMPUESTO = mGRATIFICACIONES_31A / 365 * 30.4
                        mGRAVADO = mSUELDO_POR_DIAS + mIMPUESTO

                        mIMPUESTO_2.CalculoReglamento113SinSubsEmp_(mGRAVADO)

                        mISR_X_PTU = mIMPUESTO_2.ISPT - mIMPUESTO_1.ISPT

                        'calcula I.S.R. Aguinaldo
                        If mIMPUESTO <> 0 Then
                            ' The effective rate is the extra tax divided by the monthly
                            ' equivalent. Example: an extra tax of 60 on 304 gives about 0.197,
                            ' and 3650 × 0.197 is about 720. The check on zero avoids dividing by
                            ' zero when the gratification is 0.
                            mFACTOR_ISR = mISR_X_PTU / mIMPUESTO
                            mISR_AGUI = mGRATIFICACIONES_31A * mFACTOR_ISR
                        Else
                            mISR_AGUI = 0
                        End If
                    Else
                        mISR_AGUI = 0
                    End If

                    If mCONCEPTOS.Item("31").Reglamento = 86 Then
                        ' For concept 31, only the part above its exempt amount EX31 is taxed; 31A
                        ' is taken whole.
                        mGRATIFICACIONES_31 = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total
                        mIMPUESTO = mGRATIFICACIONES_31 / 365 * 30.4
                        mGRAVADO = mSUELDO_POR_DIAS + mIMPUESTO

                        mIMPUESTO_2.CalculoReglamento113SinSubsEmp_(mGRAVADO)

                        mISR_X_AGUI = mIMPUESTO_2.ISPT - mIMPUESTO_1.ISPT

                        'calcula I.S.R. Periodo
                        If mIMPUESTO <> 0 Then
                            mFACTOR_ISR = mISR_X_AGUI / mIMPUESTO
                            ' The results for 31 and 31A accumulate in mISR_PTU, while 08A is kept
                            ' apart in mISR_AGUI; both are added together into 51B.
                            mISR_PTU += mGRATIFICACIONES_31 * mFACTOR_ISR
                        Else
                            mISR_PTU += 0
                        End If
                    Else
                        mISR_PTU += 0
                    End If

                    If mCONCEPTOS.Item("31A").Reglamento = 86 Then
                        mGRATIFICACIONES_31 = mCONCEPTOS.Item("31A").Total
                        mIMPUESTO = mGRATIFICACIONES_31 / 365 * 30.4
                        mGRAVADO = mSUELDO_POR_DIAS + mIMPUESTO

                        mIMPUESTO_2.CalculoReglamento113SinSubsEmp_(mGRAVADO)

                        mISR_X_AGUI = mIMPUESTO_2.ISPT - mIMPUESTO_1.ISPT

                        'calcula I.S.R. Periodo
                        If mIMPUESTO <> 0 Then
                            mFACTOR_ISR = mISR_X_AGUI / mIMPUESTO
                            mISR_PTU += mGRATIFICACIONES_31 * mFACTOR_ISR
                        Else
                            mISR_PTU += 0
                        End If
                    Else
                        mISR_PTU += 0
                    End If

                    ' A negative sum is floored to 0 so that 51B never becomes a negative
                    ' deduction.
                    .Item("51B").Total = mISR_PTU + mISR_AGUI
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51C by applying the effective tax rate of a full month's salary to the PGR3
    ''' total. A negative result is moved to concept 800 as a positive amount and 51C is set to 0.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        '----------------------------------------------------------------------------------------------
        'Calculo de Subsidio por Reglamento 79
        '           El Gravable es menor, tenemos Subsidio
        '           Hay que reducir los importes de I.S.P.T. de Gratificación y de Tiempo Extra
        '----------------------------------------------------------------------------------------------
        Dim mTasaImpuesto As Double = 0.0#
        Dim mIMPUESTO_1 As New CLS_IMPUESTOS
        Dim mDIAS_MES As Integer
        Dim mSUELDO_POR_DIAS As Double
        Dim mISR As Double

        Try
            With mCONCEPTOS
                Dim mCONCEPTO_51C As CLS_CONCEPTO
                mCONCEPTO_51C = .Item("51C")
                'calculo reglamento 51C
                'genero el porcentaje del impuesto
                With mCONCEPTO_51C
                    ' Captured values are checked in order Cap1, Cap2 and Cap3, and the first
                    ' nonzero one becomes Total.
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        mDIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Unlike the article 86 method, the monthly base here uses the real number
                        ' of days in the starting month, for example 31 × daily salary for a
                        ' January start.
                        mSUELDO_POR_DIAS = mTRABAJADOR.SueldoDiario * mDIAS_MES
                        mIMPUESTO_1.CalculoReglamento113SinSubsEmp_(mSUELDO_POR_DIAS)
                        ' Example: a tax of 1500 on a monthly salary of 10000 gives a rate of
                        ' 0.15. A PGR3 total of 2000 then yields 300 in 51C, while −2000 yields
                        ' 300 in concept 800 and 0 in 51C.
                        mTasaImpuesto = mIMPUESTO_1.ISPT / mSUELDO_POR_DIAS
                        mISR = mCONCEPTOS.Item("PGR3").Total * mTasaImpuesto

                        If mISR < 0 Then
                            mCONCEPTOS.Item("800").Total = mISR * -1
                            mCONCEPTO_51C.Total = 0
                        Else
                            mCONCEPTO_51C.Total = mISR
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function


#End Region


#Region "Conceptos : A-D"

    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '----------------------------------------------------------------------------------------------
        'Dias Aguinaldo
        '----------------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                ' Bonus days are capture-only: Cap1 when captured, otherwise the Total is left as
                ' it stands.
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '----------------------------------------------------------------------------------------------
        'Dias de PTU
        '----------------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS

                ' Profit-sharing days are capture-only: Cap1 when captured, otherwise the Total is
                ' left as it stands.
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences of type F for the worker within either the cut-off dates or the
    ''' period dates, taking a later start date when the worker's last movement falls inside that
    ''' window. Overridable so that a derived class can replace the counting rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada( mTRABAJADOR As CLS_TRABAJADORc,  mPERIODO As CLS_PERIODO,  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '----------------------------------------------------------------------------------------------
        'Dias de Falta Injustificada
        '----------------------------------------------------------------------------------------------
        Dim mCantidad As Integer
        Dim mFiltro As String
        Dim mRegistros As DataRow()
        Dim mFechaInicial As Date
        Dim mFechaFinal As Date

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        mCantidad = 0
                        If .Item("DIASF").Capturado = True Then
                            .Item("DIASF").Total = .Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            ' Cut-off type "A" counts absences between the period's cut-off dates;
                            ' any other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = mPERIODO.FechaCorteInicial
                                mFechaFinal = mPERIODO.FechaCorteFinal
                            Else
                                mFechaInicial = mPERIODO.FechaInicial
                                mFechaFinal = mPERIODO.FechaFinal
                            End If
                            ' If the last movement date falls inside the window, counting starts
                            ' from it, so absences recorded before that movement are ignored.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            mFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                            mRegistros = gdtFALTAS.Select(mFiltro)
                            mCantidad = mRegistros.Length
                            ' Payroll type "1" is capped at 6 absence days; for example, 8 records
                            ' count as 6, while other payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCantidad > 6 Then
                                mCantidad = 6
                            End If
                            ' The computed count is stored in Cap1 as well as in Total, so code
                            ' that reads Cap1 sees the same number even though Capturado stays
                            ' unset.
                            .Item("DIASF").Cap1 = mCantidad
                            .Item("DIASF").Total = mCantidad
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function

#End Region

End Class
