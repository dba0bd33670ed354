' Computes payroll deduction concepts 53A through 68 for one worker and period by setting the
' Total of entries in the concept collection, which each method looks up by concept code. Most
' methods keep a value typed in by hand when the concept is flagged Capturado; the others compute
' it from worker data, the global parameters in gPARAMS02, or totals of concepts that must already
' be computed (42, PERC, 51, 51A, 52, NOGR, DNOM, DVAC, DIASC, DPEND, SEPD, DAUS and 56).
' Infonavit credit days are counted from the shared tables gdtFALTAS and gdtINCAPACIDADES, and
' percentage rates come from gdtDESCUENTOsINFONAVIT. Each method catches its own exceptions and
' shows them in a message box without rethrowing, so the run goes on with whatever totals were
' already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_TORLERA

    Implements I_FORMULARIO

    ''' <summary>
    ''' Total changes only when the concept is captured, and then takes Cap1; otherwise it keeps the
    ''' value it came in with. Exento and Gravado are zeroed in both cases, so this deduction never
    ''' carries an exempt or taxable part.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With (mCONCEPTOS)
                '..CUOTAS EXTRAORDINARIAS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            ' The message carries the method name and the exception text, and nothing is rethrown,
            ' so the caller goes on to the next concept as if this one had finished.
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured-only rule of 53A, but leaves Exento and Gravado as they are.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..CUOTA_SINDICAL
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total. An uncaptured concept keeps the Total it already had.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..SEGURO POR DEFUNCION DE TRABAJADOR
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total, with the same rule as the other 53 concepts.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..VALES DE DESPENSA
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same amount to 54 and to 54A, so the two stay equal after every path that writes
    ''' them. Concept 42 must be computed first, because its Total is mirrored here. For example, a
    ''' 42 Total of 350 gives 350 on both, unless TipoNomina is 6, which forces both to 0.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                Dim mP As CLS_PERIODO = mPERIODO
                '..Si esta capturado no calculamos
                If .Item("54").Capturado Then
                    ' A captured concept whose Cap1 is zero leaves both 54 and 54A unchanged, not
                    ' zeroed.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    '..FONDO DE AHORRO
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    '..Meses sin calculo de FA
                    If mP.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1. The advance is not tied to the 54 totals in this method.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..ANTICIPO DE FONDO DE AHORRO
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is captured, Cap1 is used as is. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia, which gets the worker's company, key, payroll type
    ''' and period key.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mK As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO

            '..Si esta capturado no hacemos nada
            If mC.Item("55").Capturado Then
                mC.Item("55").Total = mC.Item("55").Cap1
            Else
                '..Cargamos la informacion del trabajador y procedemos
                mK.LoadKardexBasico()

                ' The call reads the totals of PERC, 51, 51A, 52 and NOGR, so those concepts must
                ' be computed before this one. The six zero arguments pass no amount for those
                ' positions. The payroll type is passed as text through CStr. LoadKardexBasico
                ' runs just before, so the worker's key fields are loaded when the call reads
                ' them.
                mC.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mK.ClaveCompania, _
                                                                          mK.Clave, _
                                                                          CStr(mP.TipoNomina), _
                                                                          mP.Clave, _
                                                                          mC.Item("PERC").Total, _
                                                                          mC.Item("51").Total, _
                                                                          mC.Item("51A").Total, _
                                                                          mC.Item("52").Total, _
                                                                          0, _
                                                                          0, _
                                                                          0, _
                                                                          0, _
                                                                          0, _
                                                                          0, _
                                                                          mC.Item("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the total is the first non-zero of Cap1, Cap2 and Cap3, or 0. When not
    ''' captured, a movement type of 1 zeroes it. Otherwise, for credit types 1 to 4, it counts the
    ''' days to charge and applies the formula of the credit type. For any other credit type, Total
    ''' is left untouched.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try and starting at 0, so a percentage credit with no matching rate
        ' row ends with a Total of 0.
        Dim mTasa As Double = 0
        Try
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mK As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDiasBimestre As Double
            ' Days in the calendar month of the period's start date. Only the fixed-amount credit
            ' (type 2) divides by it.
            Dim Dias_Mes As Double = Date.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month)
            Dim mSMG As Double
            Dim mVUMA As Double
            Dim mVECES As Double
            Dim mTasaInfonavit As Double = 0
            Dim mObjeto As CLS_CONCEPTO
            mObjeto = mCONCEPTOS.Item("56")
            Dim mFaltas As Integer
            Dim mSTR As String
            Dim mROWS() As DataRow
            If mObjeto.Capturado Then
                If mObjeto.Cap1 <> 0 Then
                    mObjeto.Total = mObjeto.Cap1
                ElseIf mObjeto.Cap2 <> 0 Then
                    mObjeto.Total = mObjeto.Cap2
                ElseIf mObjeto.Cap3 <> 0 Then
                    mObjeto.Total = mObjeto.Cap3
                Else
                    mObjeto.Total = 0
                End If
            Else
                '..Movimientos infonavit
                If (mTRABAJADOR.Tipo_mov_infonavit <> 1) Then
                    ' Days to charge come from one of two sources. Proportional workers start from
                    ' DiasCalculoInfonavit and subtract absences. All others add up the day
                    ' concepts of this payroll.
                    If mTRABAJADOR.TipoCredito = 1 Or
                        mTRABAJADOR.TipoCredito = 2 Or
                        mTRABAJADOR.TipoCredito = 3 Or
                        mTRABAJADOR.TipoCredito = 4 Then
                        '..TODO EL PERIODO
                        If mTRABAJADOR.InfonavitProporcional Then
                            mDiasBimestre = mTRABAJADOR.DiasCalculoInfonavit
                            ' Filter expression for DataTable.Select. Single quotes in the worker
                            ' key are doubled so they stay inside the string literal. The range
                            ' runs from the credit start date to the period end, and only absence
                            ' types F, O, P, R and S are counted.
                            mSTR = "(cve146='" & mK.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mK.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            mROWS = gdtFALTAS.Select(mSTR)
                            mFaltas = mROWS.Length
                            ' Incapacity rows of types I, M and T in the same date range are added
                            ' to the absence count. Each matching row counts as one day.
                            mSTR = "(CLAVE_TRABAJADOR='" & mK.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mK.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            mROWS = gdtINCAPACIDADES.Select(mSTR)
                            mFaltas = mFaltas + mROWS.Length
                            ' Absences can be more than the available days, so the result is
                            ' floored at 0. For example, 60 days with 3 absences and 2
                            ' incapacities leaves 55.
                            mDiasBimestre -= mFaltas
                            If mDiasBimestre <= 0 Then mDiasBimestre = 0
                        Else
                            ' Needs the DNOM, DVAC, DIASC, DPEND and SEPD totals to be computed
                            ' earlier in the run.
                            mDiasBimestre = mCONCEPTOS.Item("DNOM").Total +
                            mCONCEPTOS.Item("DVAC").Total +
                            mCONCEPTOS.Item("DIASC").Total +
                            mCONCEPTOS.Item("DPEND").Total +
                            mCONCEPTOS.Item("SEPD").Total
                        End If

                        '..CREDITO INFONAVIT
                        If (mTRABAJADOR.TipoCredito = 1) Or
                            (mTRABAJADOR.TipoCredito = 4) Then
                            '..PORCENTAJ0
                            If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                ' The cutoff compares the grant date with a text date, which
                                ' Option Strict Off allows. The divisor is the daily UMA when
                                ' concept 56 is flagged AplicaUma = "SI", and the minimum wage
                                ' otherwise. Dividing the integrated daily wage by it gives the
                                ' multiple used to find the rate row.
                                mVUMA = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                mVECES = mTRABAJADOR.SueldoIntegrado / mVUMA
                                Dim resultados() As DataRow
                                ' Picks the row whose range holds the multiple, with a lower bound
                                ' that is exclusive and an upper bound that is inclusive. If no
                                ' row matches, mTasa stays 0.
                                resultados = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mVECES & " AND Rango_superior >= " & mVECES)
                                If resultados.Length > 0 Then
                                    ' A credit value of 20, 25 or 30 selects the column of that
                                    ' name. Any other value is used directly as the percentage.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        mTasa = CType(resultados(0)("20%"), Double)
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        mTasa = CType(resultados(0)("25%"), Double)
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        mTasa = CType(resultados(0)("30%"), Double)
                                    Else
                                        mTasa = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                ' For grant dates after the cutoff, the credit value is the
                                ' percentage itself.
                                mTasa = mTRABAJADOR.ValorCredito
                            End If

                            ' The percentage is applied to the integrated daily wage times the
                            ' days. For example, a rate of 20, a wage of 500 and 60 days give 20 ×
                            ' 500 × 60 / 100 = 6000.
                            mObjeto.Total = (mTasa * (mTRABAJADOR.SueldoIntegrado * (mDiasBimestre))) / 100
                            ' Daily amount for the same rate, for example 500 × 0.20 = 100. It is
                            ' kept only in this local variable.
                            mTasaInfonavit = mTRABAJADOR.SueldoIntegrado * (mTasa / 100)
                        ElseIf (mTRABAJADOR.TipoCredito = 2) Then
                            '..CUOTA FIJA
                            mObjeto.Total = (mTRABAJADOR.ValorCredito / Dias_Mes) * (mDiasBimestre)
                            ' Fixed monthly amount prorated by the days of the start month. For
                            ' example, 3100 / 31 × 15 = 1500. The daily figure here divides by 30
                            ' instead.
                            mTasaInfonavit = (mTRABAJADOR.ValorCredito / 30)
                        ElseIf (mTRABAJADOR.TipoCredito = 3) Then
                            '..VECES SMG
                            mSMG = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Two monthly multiples of the UMA or minimum wage are spread over the
                            ' bimester's days, then charged for the counted days plus DAUS. For
                            ' example, 100 × 15 × 2 / 61 ≈ 49.18 per day, and 15 days give ≈
                            ' 737.70. A Dias_Bim of 0 gives Infinity or NaN, since Double division
                            ' does not throw.
                            mObjeto.Total = ((mSMG * mTRABAJADOR.ValorCredito) * 2 / mP.Dias_Bim) * (mDiasBimestre + mCONCEPTOS.Item("DAUS").Total)
                            mTasaInfonavit = (mSMG * mTRABAJADOR.ValorCredito) / 30
                        End If
                    End If
                Else
                    ' A movement type of 1 zeroes the deduction whatever the credit type.
                    mObjeto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..Reembolso
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores the Capturado flag and takes the first non-zero of Cap1, Cap2 and Cap3. If all three
    ''' are zero, Total keeps its previous value. Nothing is assigned as the return value, so
    ''' callers get Nothing.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With (mCONCEPTOS)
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
    ''' Same first-non-zero rule as 56A, with no Capturado check. The extra collections it receives
    ''' are not read here.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With (mCONCEPTOS)
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 comes first. Otherwise, workers whose trimmed CategoriaFactor is "S" get the
    ''' fixed CuotaSindicalMonto when it is non-zero. In every other case Total stays as it was.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mK As CLS_TRABAJADORc = mTRABAJADOR
            '..Inicializamos
            Dim mSMG As Double
            mSMG = IIf(mC.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '..Cuota sindical
            If mC.Item("58").Capturado Then
                mC.Item("58").Total = mC.Item("58").Cap1
            ElseIf (mK.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0) Then
                mC.Item("58").Total = gPARAMS02.CuotaSindicalMonto
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' AndAlso skips the Capturado check for workers outside category "S". Those workers keep their
    ''' prior Total even when an amount was captured.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With (mCONCEPTOS)
                '..Seguro de Vida Croc
                If mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso .Item("58A").Capturado Then
                    .Item("58A").Total = .Item("58A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as 58A: only a category "S" worker with a captured value gets Cap1 as Total.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With (mCONCEPTOS)
                '..Descuentos sindicales
                If mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso .Item("58B").Capturado Then
                    .Item("58B").Total = .Item("58B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Total is reset to 0 first, so an uncaptured concept always ends at 0.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '..Inicializamos
            Dim mSMG As Double
            mSMG = IIf(mC.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mC.Item("59").Total = 0
            '..Comedor
            If mC.Item("59").Capturado Then
                ' A non-zero Cap1 is taken as the amount. Otherwise Cap2 is multiplied by the
                ' Alimentos parameter, for example 10 × 25 = 250. When both are zero, the Total
                ' stays 0.
                If mC.Item("59").Cap1 <> 0 Then
                    '..Capturada
                    mC.Item("59").Total = mC.Item("59").Cap1
                ElseIf mC.Item("59").Cap2 <> 0 Then
                    mC.Item("59").Total = mC.Item("59").Cap2 * gPARAMS02.Alimentos
                Else
                    mC.Item("59").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Total starts at 0. A captured Cap1 wins. Otherwise category "S" workers get the union
    ''' life insurance parameter, and everyone else stays at 0.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                Dim mK As CLS_TRABAJADORc = mTRABAJADOR
                '..Inicializamos
                .Item("60A").Total = 0
                '..SEGURO DE VIDA
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf mK.CategoriaFactor.Trim = "S" Then
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Always recomputed, with no Capturado check: the daily wage times Cap1 plus Cap2. For
    ''' example, 400 × 3 + 150 = 1350. When both captures are empty the Total becomes 0, replacing
    ''' any earlier value.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mK As CLS_TRABAJADORc = mTRABAJADOR
            With (mCONCEPTOS)
                '..Anticipo de sueldo
                .Item("61").Total = mK.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy. When the concept is not captured, the Total it entered with is kept.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1. The balances collection it receives is not read in this method.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With (mCONCEPTOS)
                '..gastos funerales
                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total.
    ''' </summary>
    Public Function d_65B_ANTICIPO_CAJA_CHICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..Anticipo de caja chica
                If .Item("65B").Capturado Then
                    .Item("65B").Total = .Item("65B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_ANTICIPO_CAJA_CHICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..Caseta Telefonica Descuento llamadas
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1 into Total.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..Reposicion de tarjeta
                If .Item("65F").Capturado Then
                    .Item("65F").Total = .Item("65F").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when concept 56 has a non-zero Total, so 56 must be computed first. With no
    ''' Infonavit deduction, 66 is zeroed even if an amount was captured.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mM As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mC.Item("56").Total <> 0 Then
                With (mC)
                    ' Takes the first non-zero capture. If all three are zero, the fallback to
                    ' Cap1 also gives 0.
                    If .Item("66").Capturado Then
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
                        ' Charges against the policy amount using the bimonthly accumulation from
                        ' the annual collection. At bimester end only the missing part is charged:
                        ' a policy of 15 with 10 already accumulated gives 5. In earlier periods
                        ' the full policy is charged while the accumulation is below it. Once the
                        ' accumulation reaches the policy, the charge is 0.
                        If mM.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            If mP.IsBimestreFin Then
                                mC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mM.Item("66").AcumuladoBimestral
                            Else
                                mC.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                            End If
                        Else
                            mC.Item("66").Total = 0
                        End If
                    End If
                End With
            Else
                mC.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1. An uncaptured concept keeps its prior Total.
    ''' </summary>
    Public Function d_67_HABITACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..Habitacion
                If .Item("67").Capturado Then
                    .Item("67").Total = .Item("67").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_HABITACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy of Cap1, the same rule as the other fixed deductions in this class.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With (mCONCEPTOS)
                '..Responsabilidades
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function


End Class
