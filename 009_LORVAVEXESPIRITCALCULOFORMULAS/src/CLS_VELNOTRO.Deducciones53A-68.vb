' Computes the payroll deduction concepts from 53A through 68 for one worker and one period. Each
' method looks up its concept by code in the mCONCEPTOS collection and sets that concept's Total.
' Most methods simply copy the captured amount Cap1 when the concept is flagged Capturado. The
' rest derive Total from other concepts' totals, worker fields, the period, the shared gPARAMS02
' parameters or the shared tables gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Several
' methods read totals set elsewhere: 54 reads 42, 55 reads PERC, 51, 51A, 52 and NOGR, and 66
' reads 56. Those concepts must therefore be computed first. Results travel only through the
' mutated concept objects, because no method assigns a meaningful return value.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

Partial Public Class CLS_VELNOTRO
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

    'DEDUCCION "53A", "CUOTA SIND.OBRAS.EXTRAORD.",
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception is shown in a message box and then swallowed, so the caller keeps running
        ' and the concept keeps whatever Total it had when the failure happened.
        Try
            With mCONCEPTOS
                ' Total is written only for captured entries; when the entry is not captured,
                ' Total keeps its prior value.
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If

                ' Exento and Gravado are zeroed on every call, captured or not, so this deduction
                ' never keeps exempt or taxable parts after this method runs.
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With

        Catch ex As Exception
            ' The message prefix carries the method name so the user can tell which concept
            ' failed.
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function
    'DEDUCCION 53B CUOTA_SIND_DEFUNCION CAPTURADO
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Follows the same capture-only pattern as 53A, but Exento and Gravado are left
                ' untouched here.
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    'DEDUCCION 53C SEGURO_DEFUNCION
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured Cap1 becomes Total; without capture, nothing changes.
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    'DEDUCCION 53D VALES_DESPENSA
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured Cap1 becomes Total; no exempt or taxable split is set here.
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FONDO AHORRO"
    'PC bloque de fondo de ahorro NCC VELNOTRO
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODOt As CLS_PERIODO

                ' mPERIODOt refers to the same period object passed in, so reading TipoNomina
                ' through it is the same as reading mPERIODO.
                mPERIODOt = mPERIODO

                ' When captured with a nonzero Cap1, both 54 and 54A get that amount. When
                ' captured with Cap1 zero, neither total is touched; they are not zeroed.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' When not captured, both totals mirror concept 42's Total, which must already
                    ' be final. For example, a 42 total of 350 makes 54 and 54A both 350.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    ' Payroll type 6 overrides the mirrored amount with zero. This applies only on
                    ' the non-captured path, so a captured amount still goes through on that
                    ' payroll type.
                    If mPERIODOt.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    'FONDO DE AHORRO
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "PENSION ALIMENTICIA"
    'PENSION ALIMENTICIA
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc,
                                               mPERIODO As CLS_PERIODO,
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured amount is taken as is, and the kardex is not loaded.
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' The worker's kardex is loaded before the shared calculation runs, and only
                    ' on the non-captured path.
                    Call mTRABAJADOR.LoadKardexBasico()

                    ' Delegates to the shared CalculaPensionAlimenticia, passing company, worker
                    ' key, payroll type as a string, period key, the totals of PERC, 51, 51A and
                    ' 52, six zero arguments and the NOGR total. All those concepts must be
                    ' computed before this method.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania,
                                                                         mTRABAJADOR.Clave,
                                                                         CStr(mPERIODO.TipoNomina),
                                                                         mPERIODO.Clave,
                                                                         mCONCEPTOS.Item("PERC").Total,
                                                                         mCONCEPTOS.Item("51").Total,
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

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "INFONAVIT"

    ''' <summary>
    ''' Sets concept 56. A captured entry takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise
    ''' the amount is computed from the worker's credit type and a day count. Credit types outside 1
    ''' to 4 leave Total untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'con las siguientes instrucciones, resuelvo el periodo al monto del credito de infonavit, calculos que se pasaron de delphi

        d_56_CreditoInfonavit = Nothing
        ' TotalDiasPeriodo is the day base for the charge. mdiasMes is the length of the calendar
        ' month in which the period starts, for example 28 or 29 for February, and only credit
        ' type 2 uses it.
        Dim TotalDiasPeriodo, mdiasMes As Double
        Dim dtExcel2 As DataRow()
        ' The percentage stays 0 unless a branch sets it. For an older credit of type 1 or 4 whose
        ' factor matches no band row, the charge ends up 0.
        Dim Infonavitpercent As Double = 0
        Dim smg As Double
        Try
            With mPERIODO

                With mTRABAJADOR
                    'dias del mes
                    mdiasMes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                    With mCONCEPTOS

                        Dim Concepto As CLS_CONCEPTO
                        Concepto = .Item("56")
                        Dim mfaltas As Integer
                        Dim sSLQ As String

                        ' Captured cascade: Cap1 wins if nonzero, then Cap2, then Cap3. For
                        ' example, Cap1 0 and Cap2 150 gives 150, and all three zero gives 0.
                        If Concepto.Capturado Then
                            '21 DE FEBRERO DE 2011
                            If Concepto.Cap1 <> 0 Then
                                Concepto.Total = Concepto.Cap1
                            Else
                                If Concepto.Cap2 <> 0 Then
                                    Concepto.Total = Concepto.Cap2
                                Else
                                    If Concepto.Cap3 <> 0 Then
                                        Concepto.Total = Concepto.Cap3
                                    Else
                                        Concepto.Total = 0
                                    End If
                                End If
                            End If
                        Else
                            ' A Tipo_mov_infonavit of 1 forces the total to zero; any other value
                            ' deducts for credit types 1 to 4.
                            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                                'deducir
                                If mTRABAJADOR.TipoCredito = 1 Or _
                                   mTRABAJADOR.TipoCredito = 2 Or _
                                   mTRABAJADOR.TipoCredito = 3 Or _
                                   mTRABAJADOR.TipoCredito = 4 Then
                                    If mTRABAJADOR.InfonavitProporcional Then
                                        ' In proportional mode, the base is the worker's
                                        ' DiasCalculoInfonavit minus the absences and incapacities
                                        ' recorded since the credit began.
                                        TotalDiasPeriodo = mTRABAJADOR.DiasCalculoInfonavit
                                        'valido si tiene faltas
                                        sSLQ = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                               "(fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                               "(tipo IN ('F','O','P','R','S'))"

                                        ' Counts gdtFALTAS rows for this worker with type F, O, P,
                                        ' R or S, dated from the credit start to the period end.
                                        ' Apostrophes in the key are doubled so they don't break
                                        ' the filter expression, and each matching row counts as
                                        ' one day.
                                        dtExcel2 = gdtFALTAS.Select(sSLQ)
                                        mfaltas = dtExcel2.Length

                                        sSLQ = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " & _
                                                "(FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                                "(tipo in ('I','M','T'))"
                                        ' The same worker and date window is used, this time
                                        ' counting incapacity rows of type I, M or T.
                                        dtExcel2 = gdtINCAPACIDADES.Select(sSLQ)

                                        ' Absences and incapacities are added together into one
                                        ' deduction count.
                                        mfaltas += dtExcel2.Length

                                        ' For example, 15 calculation days with 3 absences and 1
                                        ' incapacity gives 11. The clamp keeps the base at zero or
                                        ' above, so the charge never turns negative.
                                        TotalDiasPeriodo -= mfaltas
                                        If TotalDiasPeriodo <= 0 Then
                                            TotalDiasPeriodo = 0
                                        End If
                                    Else
                                        ' In non-proportional mode, the base is the sum of the
                                        ' DNOM, DVAC, DIASC, DPEND and SEPD totals, which must
                                        ' already be computed.
                                        TotalDiasPeriodo = .Item("DNOM").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                                    End If

                                    ' Credit types 1 and 4 charge a percentage of the integrated
                                    ' daily salary times the day base.
                                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                        ' Credits granted on or before the cut-off in the literal
                                        ' look up their percentage in the band table. Later
                                        ' credits use ValorCredito directly as the percentage.
                                        If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                            ' The reference wage is UMA_Diario when concept 56 has
                                            ' AplicaUma "SI", and SalarioMinimoDf otherwise.
                                            smg = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                            ' The factor expresses the integrated salary in
                                            ' multiples of the reference wage. For example, 500
                                            ' over 100 gives 5, which selects the band with
                                            ' Rango_inferior below 5 and Rango_superior at or
                                            ' above 5.
                                            Dim factor = mTRABAJADOR.SueldoIntegrado / smg
                                            dtExcel2 = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & factor & " AND Rango_superior >= " & factor)
                                            If dtExcel2.Length > 0 Then
                                                ' A ValorCredito of 20, 25 or 30 reads the column of
                                                ' the same name from the first matching band. Any
                                                ' other value is used as the percentage itself.
                                                If mTRABAJADOR.ValorCredito = 20 Then
                                                    Infonavitpercent = dtExcel2(0)("20%")
                                                ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                    Infonavitpercent = dtExcel2(0)("25%")
                                                ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                    Infonavitpercent = dtExcel2(0)("30%")
                                                Else
                                                    Infonavitpercent = mTRABAJADOR.ValorCredito
                                                End If
                                            End If
                                        Else
                                            Infonavitpercent = mTRABAJADOR.ValorCredito
                                        End If

                                        ' For example, a percentage of 20, an integrated salary of
                                        ' 500 and 14 days give 20 × (500 × 14) / 100 = 1400.
                                        Concepto.Total = Infonavitpercent * (mTRABAJADOR.SueldoIntegrado * TotalDiasPeriodo) / 100
                                        Dim ImporteDiario As Double = mTRABAJADOR.SueldoIntegrado
                                        Dim valorInfo As Double = Infonavitpercent / 100

                                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                        '21 DE FEBRERO DE 2011
                                        Concepto.Total = ((mTRABAJADOR.ValorCredito / mdiasMes) * (TotalDiasPeriodo))

                                        ' The type 2 total above treats ValorCredito as a monthly
                                        ' amount spread over the actual month length. For example,
                                        ' 3100 in a 31-day month over 14 days gives 1400.
                                        ' ImporteDiario here divides by a flat 30 instead.
                                        Dim ImporteDiario As Double = mTRABAJADOR.ValorCredito / 30

                                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                        ' Type 3 uses the same AplicaUma rule to choose the
                                        ' reference wage.
                                        smg = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                        ' ValorCredito counts reference wages per month. The
                                        ' monthly amount is doubled for the bimester, divided by
                                        ' Dias_Bim and multiplied by the day base plus the DAUS
                                        ' total. For example, 100 × 15 × 2 / 60 × (14 + 1) = 750.
                                        Concepto.Total = (smg * mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim * (TotalDiasPeriodo + .Item("DAUS").Total)

                                        Dim ImporteDiario As Double = smg * mTRABAJADOR.ValorCredito / 30
                                    End If
                                End If

                            Else
                                ' This is reached only when Tipo_mov_infonavit is 1, whatever the
                                ' credit type.
                                Concepto.Total = 0
                            End If
                        End If
                    End With

                End With
            End With

        Catch ex As Exception
            ' The message is labelled d_56_CREDITO_INFONAVIT_ rather than the method's exact name.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    'REEMBOLSO INFONAVIT
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured Cap1 becomes the reimbursement total; otherwise Total is kept.
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    'AJUSTE INFONAVIT
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' No Capturado check is made here: the first nonzero of Cap1, Cap2 and Cap3 wins,
                ' and when all three are zero, Total keeps its previous value.
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                Else
                    If .Item("56A").Cap2 <> 0 Then
                        .Item("56A").Total = .Item("56A").Cap2
                    Else
                        If .Item("56A").Cap3 <> 0 Then
                            .Item("56A").Total = .Item("56A").Cap3
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    'COMPLEMENTO DE INFONAVIT NOTA DE CREDITO
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '22 DE FEBRERO DE 2011
        'infonavitc es para el complemeto de infonavit que se genera cuando el trabajador tiene mas de un credito
        'NOTA DE CREDITO

        Try
            ' The same first-nonzero cascade over Cap1, Cap2 and Cap3 as 56A, again without a
            ' Capturado check. All zeros leave Total unchanged.
            With mCONCEPTOS

                'DESCUENTO PROPIO
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                Else
                    If .Item("56C").Cap2 <> 0 Then
                        .Item("56C").Total = .Item("56C").Cap2
                    Else
                        If .Item("56C").Cap3 <> 0 Then
                            .Item("56C").Total = .Item("56C").Cap3
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            ' The message prefix reads p_56C_ComplementoInfonavit.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function
#End Region

#Region "CUOTAS Y SINDICALES"

    ''' <summary>
    ''' Sets concept 58 from the captured Cap1, or else from a flat parameter amount for category S
    ''' workers. No other case writes Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Valor As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    ' Trimming makes a padded "S " count as S. A zero CuotaSindicalMonto means no
                    ' flat charge, and Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Only category S workers are considered. A captured amount for anyone else is
                ' ignored, and their Total is left as it was.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try

    End Function
    'OTROS DESCUENTOS SINDICAL
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The same category S gate as 58A applies before the captured Cap1 is copied.
                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1


                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "COMEDOR"
    'DEDUCCION 59 COMEDOR_EMPLEADOS
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
   ByVal mPERIODO As CLS_PERIODO,
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Valor As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Reset first, so a non-captured or all-zero entry always ends at zero rather than
                ' keeping a stale amount.
                .Item("59").Total = 0

                If .Item("59").Capturado Then
                    ' Cap1 is a direct amount. Otherwise Cap2 is a count priced at
                    ' gPARAMS02.Alimentos, so 10 meals at 45 give 450.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1

                    Else
                        If .Item("59").Cap2 <> 0 Then
                            .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                        Else
                            .Item("59").Total = 0
                        End If


                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "SEGURO VIDA"

    'SEGURO DE VIDA
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The total is reset, then set from captured Cap1, or else from
                ' SeguroVidaSindicato for category S workers. Everyone else stays at zero.
                .Item("60A").Total = 0
                If mCONCEPTOS.Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                        .Item("60A").Total = gPARAMS02.SeguroVidaSindicato

                    End If

                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "ANTICIPO"

    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' No capture check is made. Cap1 counts days at the worker's SueldoDiario and
                    ' Cap2 adds a fixed amount, so 2 days at 400 plus 100 gives 900, and zero
                    ' captures give 0.
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + .Item("61").Cap2
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try


    End Function

#End Region

#Region "OTRAS DEDUCCIONES"

    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Captured Cap1 becomes the total; otherwise Total is unchanged.
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS

                ' mSALDOS is received but not read; only the captured Cap1 sets Total.
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try

    End Function

    'ANTICIPO DE CAJA CHICA
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Captured Cap1 becomes the petty-cash advance; otherwise Total is kept.
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try

    End Function

    'DESCUENTO LLAMADAS
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Captured Cap1 becomes the call-charge total.
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Captured Cap1 becomes the card replacement charge.
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try


    End Function

#End Region

#Region "SEGURO VIVIENDA"

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '20 DE FEBRERO DE 2011

        Try
            ' Concept 66 applies only when concept 56 already has a nonzero Total, so
            ' d_56_CreditoInfonavit must run first. With no credit charge, 66 is zero.
            If mCONCEPTOS.Item("56").Total <> 0 Then
                With mCONCEPTOS.Item("66")

                    ' Captured cascade over Cap1, Cap2 and Cap3. When all three are zero, the
                    ' final branch assigns Cap1, which is zero.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            If .Cap2 <> 0 Then
                                .Total = .Cap2
                            Else
                                If .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = .Cap1
                                End If
                            End If
                        End If
                    Else
                        ' The policy amount is topped up per bimester. Below the policy, the
                        ' bimester's last period charges only the shortfall, for example 15 − 10 =
                        ' 5, while other periods charge the full policy. Once the accrual reaches
                        ' the policy, the charge is 0.
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If mPERIODO.IsBimestreFin Then
                                mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                            Else
                                .Total = gPARAMS02.PolizaSeguroInfonavit
                            End If
                        Else
                            .Total = 0
                        End If

                    End If
                End With
            Else
                mCONCEPTOS.Item("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "HABITACION"
    Public Function d_67_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Captured Cap1 becomes the housing total; otherwise Total is unchanged.
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "RESPONSABILIDADES"

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Captured Cap1 becomes the responsibilities total. A failure is reported and
                ' swallowed like the other deductions.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
End Namespace
