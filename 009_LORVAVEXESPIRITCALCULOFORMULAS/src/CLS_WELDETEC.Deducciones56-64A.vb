' Computes payroll deduction concepts 56 through 64A for one worker and period by writing into the
' shared concept collection: each concept's Total, plus the Saldo of concept 63. Each method first
' checks whether the user captured a value (Capturado or Cap1..Cap3) and uses it. Otherwise it
' applies a rule built from worker fields, period dates, the global parameters in gPARAMS02 and
' the global tables of absences, incapacities and discount ranges. Several rules read the totals
' of other concepts (DVIG, DPEND, DVAC, DPXP, and 56 for 56B), so those must be computed before
' these methods run. Any exception is caught inside its method and shown in a message box with the
' method name, and the affected Total keeps whatever value it had before the failure.
Option Explicit On
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_EMPLEADOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_WELDETEC : Implements I_FORMULARIO


    ''' <summary>
    ''' Sets the Total of concept 56. A captured value wins. Workers whose Tipo_mov_infonavit is 1
    ''' are skipped, leaving the Total as it was. Otherwise TipoCredito selects the formula: a
    ''' percentage of the integrated salary (types 1 and 4), a per-day share of a bimestral amount
    ''' (types 2 and 3), or a per-day share counted from the credit start date (any other type).
    ''' Most formulas multiply by the day sum DVIG + DPEND + DVAC + DPXP, so those concepts must
    ''' already hold their totals.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTempPeriodo As CLS_PERIODO = mPERIODO
            Dim mDiasPeriodo As Double = mTempPeriodo.Dias
            Dim mDiasBimestre As Double = DateTime.DaysInMonth(mTempPeriodo.FechaInicial.Year, mTempPeriodo.FechaInicial.Month)
            Dim mSalarioIntegradoEnMinimos As Double
            Dim mValorPorcentual As Double = 0
            Dim mResFechaAplicacionCredito As DataRow()

            Dim mDiasConceptos As Double
            Dim mDiasFaltas As Integer = 0
            Dim mDiasIncap As Integer = 0
            Dim mQuery As String
            Dim mDiasEfecAjuste As Double
            Dim mValor As Double
            Dim mDV As Integer
            Dim mFactor As Double

            With mTempTrab
                mDiasEfecAjuste = .DiasTrabajados - mTempConc.Item("DVAC").Total
            End With

            ' mDV is an Integer, so a fractional DVIG total is rounded to the nearest whole
            ' number, with halves going to even, before it joins the day sums below.
            mDV = mTempConc.Item("DVIG").Total
            ' A captured concept takes Cap1 as its Total, even when Cap1 is zero.
            If mTempConc.Item("56").Capturado Then
                mTempConc.Item("56").Total = mTempConc.Item("56").Cap1
            Else
                ' With a movement type of 1 no branch below runs, and the Total of 56 is not
                ' written at all.
                If (mTRABAJADOR.Tipo_mov_infonavit <> 1) Then
                    ' The DataTable.Select filter keeps the worker's absence rows of types F, S, P
                    ' or X whose date falls between the period's cut dates. Dates are written as
                    ' dd/MM/yyyy text inside the expression, and each matching row counts as one
                    ' day.
                    mQuery = "(cve146='" & mTempTrab.Clave & "') and " &
                                "(fha194>='" & Format(mTempPeriodo.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mTempPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                                "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                    mDiasFaltas = gdtFALTAS.Select(mQuery).Length
                    ' Counts the worker's incapacity rows in the same cut range, one day per row.
                    mQuery = "(CLAVE_TRABAJADOR = '" & mTempTrab.Clave & "') and " &
                                "(fecha>='" & Format(mTempPeriodo.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mTempPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "')"
                    mDiasIncap = gdtINCAPACIDADES.Select(mQuery).Length

                    '********************NUEVO CALCULO DE CREDITO INFONAVIT 30-11-2012
                    If mTempTrab.TipoCredito = 1 Or mTempTrab.TipoCredito = 4 Then
                        'Este cambio fue hecho el 29-11-2012
                        If mTempTrab.FechaOtorgamiento <= CDate("30/1/1998") Then
                            ' IIf evaluates both gPARAMS02 values and picks UMA_Diario when the
                            ' concept's AplicaUma flag is "SI", otherwise SalarioMinimoDf.
                            Dim mSalMin As Double = IIf(mTempConc.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Expresses the integrated salary in multiples of that daily base. For
                            ' example, a SueldoIntegrado of 450 over a base of 150 gives 3.
                            mSalarioIntegradoEnMinimos = mTempTrab.SueldoIntegrado / mSalMin
                            'Busco en la zona que le corresponde
                            mResFechaAplicacionCredito = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mSalarioIntegradoEnMinimos & " AND Rango_superior >= " & mSalarioIntegradoEnMinimos)

                            ' If no band matches, mValorPorcentual stays 0, and the formula below
                            ' yields a Total of 0.
                            If mResFechaAplicacionCredito.Length > 0 Then
                                ' A ValorCredito of 20, 25 or 30 selects the band's column of that
                                ' name. Any other ValorCredito is used directly as the percentage,
                                ' without looking at the band.
                                If mTempTrab.ValorCredito = 20 Then
                                    mValorPorcentual = mResFechaAplicacionCredito(0)("20%")
                                ElseIf mTempTrab.ValorCredito = 25 Then
                                    mValorPorcentual = mResFechaAplicacionCredito(0)("25%")
                                ElseIf mTempTrab.ValorCredito = 30 Then
                                    mValorPorcentual = mResFechaAplicacionCredito(0)("30%")
                                Else
                                    mValorPorcentual = mTempTrab.ValorCredito
                                End If
                            End If
                            ' Percentage times integrated salary times the day sum, divided by
                            ' 100. For example, 20 × 300 × (6 + 1 + 0 + 0) / 100 = 420.
                            mTempConc.Item("56").Total = (mValorPorcentual * (mTempTrab.SueldoIntegrado * (mDV + mTempConc.Item("DPEND").Total + mTempConc.Item("DVAC").Total + mTempConc.Item("DPXP").Total))) / 100
                        Else
                            ' Grants after the cutoff date skip the band lookup and use
                            ' ValorCredito directly as the percentage over the same day sum.
                            mTempConc.Item("56").Total = CDbl((mTempTrab.ValorCredito * (mTempTrab.SueldoIntegrado * (mDV + mTempConc.Item("DPEND").Total + mTempConc.Item("DVAC").Total + mTempConc.Item("DPXP").Total))) / 100)
                        End If

                    ElseIf mTempTrab.TipoCredito = 2 Then 'Crédito inicial
                        ' When the grant predates the period, the daily charge is ValorCredito × 2
                        ' / Dias_Bim. For example, 1000 × 2 / 61 ≈ 32.79 per day, and over 7 days
                        ' that is about 229.51.
                        If mTempTrab.FechaOtorgamiento < mTempPeriodo.FechaInicial Then
                            mTempConc.Item("56").Total = (mTempTrab.ValorCredito * 2 / mTempPeriodo.Dias_Bim * (mDV + mTempConc.Item("DPEND").Total + mTempConc.Item("DVAC").Total + mTempConc.Item("DPXP").Total))
                        ElseIf (mTempTrab.FechaOtorgamiento >= mTempPeriodo.FechaInicial And mTempTrab.FechaOtorgamiento <= mTempPeriodo.FechaFinal) Then
                            ' Counts the days from the grant date to the period end, both
                            ' inclusive. A grant on the 10th with the period ending on the 15th
                            ' gives 6 days.
                            mDiasConceptos = CDbl(DateDiff(DateInterval.Day, mTempTrab.FechaOtorgamiento, mTempPeriodo.FechaFinal) + 1)
                            mDiasFaltas = 0
                            mDiasIncap = 0
                            ' Recounts absences and incapacities from the grant date, not from the
                            ' period's start, up to the cut end date. Only days after the grant
                            ' reduce the charge.
                            mQuery = "(cve146='" & mTempTrab.Clave & "') and " &
                                        "(fha194>='" & Format(mTempTrab.FechaOtorgamiento, "dd/MM/yyyy") & "' and fha194<='" & Format(mTempPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                                        "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            mDiasFaltas = gdtFALTAS.Select(mQuery).Length
                            mQuery = "(CLAVE_TRABAJADOR = '" & mTempTrab.Clave & "') and " &
                                        "(fecha>='" & Format(mTempTrab.FechaOtorgamiento, "dd/MM/yyyy") & "' and fecha<='" & Format(mTempPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            mDiasIncap = gdtINCAPACIDADES.Select(mQuery).Length
                            ' The remaining days replace DVIG in this formula. For example, 6 days
                            ' minus 1 absence and 0 incapacities leaves 5.
                            mDiasConceptos -= (mDiasIncap + mDiasFaltas)

                            mValor = (mTempTrab.ValorCredito * 2 / mPERIODO.Dias_Bim)
                            ' This branch adds DPEND and DVAC to the remaining days but does not
                            ' add DPXP.
                            mTempConc.Item("56").Total = (mValor * (mDiasConceptos + mTempConc.Item("DPEND").Total + mTempConc.Item("DVAC").Total))
                        End If
                    ElseIf mTempTrab.TipoCredito = 3 Then 'Bimestral / 3-WELDETEC/ LORVAVEX 7.2
                        ' A positive FactorSubcidio scales the bimestral amount. For example, a
                        ' factor of 100 with ValorCredito 2 and Dias_Bim 60 gives 100 × 2 × 2 / 60
                        ' ≈ 6.67 per day of the day sum.
                        If gPARAMS02.FactorSubcidio > 0 Then
                            mFactor = gPARAMS02.FactorSubcidio
                            Dim mV As Double = mFactor * mTempTrab.ValorCredito * 2 / mPERIODO.Dias_Bim
                            mTempConc.Item("56").Total = (mV * (mDV + mTempConc.Item("DPEND").Total + mTempConc.Item("DVAC").Total + mTempConc.Item("DPXP").Total))
                        Else
                            ' Without a factor, the same bimestral share is scaled by the UMA or
                            ' minimum-wage daily base, chosen by the concept's AplicaUma flag.
                            Dim mSalMin As Double = IIf(mTempConc.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mTempConc.Item("56").Total = (mSalMin * mTempTrab.ValorCredito * 2 / mPERIODO.Dias_Bim * (mDV + mTempConc.Item("DPEND").Total + mTempConc.Item("DVAC").Total + mTempConc.Item("DPXP").Total))
                        End If
                    Else
                        ' Other credit types are charged only in the period that contains
                        ' FechaIniciaCredito. In every other period the Total of 56 is not
                        ' written.
                        If (mTempTrab.FechaIniciaCredito >= mTempPeriodo.FechaInicial And mTempTrab.FechaIniciaCredito <= mTempPeriodo.FechaFinal) Then
                            mDiasConceptos = CDbl(DateDiff(DateInterval.Day, mTempTrab.FechaIniciaCredito, mTempPeriodo.FechaFinal) + 1)
                            mDiasFaltas = 0
                            mDiasIncap = 0
                            mQuery = "(cve146='" & mTempTrab.Clave & "') and " &
                                        "(fha194>='" & Format(mTempTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mTempPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                                        "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            mDiasFaltas = gdtFALTAS.Select(mQuery).Length
                            mQuery = "(CLAVE_TRABAJADOR = '" & mTempTrab.Clave & "') and " &
                                        "(fecha>='" & Format(mTempTrab.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(mTempPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            mDiasIncap = gdtINCAPACIDADES.Select(mQuery).Length
                            ' Subtracts the absences and incapacities dated on or after the start
                            ' date. The result is multiplied by the daily share alone, without
                            ' DPEND, DVAC or DPXP.
                            mDiasConceptos -= (mDiasIncap + mDiasFaltas)
                            mValor = (mTempTrab.ValorCredito * 2 / mPERIODO.Dias_Bim)
                            mTempConc.Item("56").Total = (mValor * mDiasConceptos)
                        End If
                    End If
                End If
            End If


            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero value among Cap1, Cap2 and Cap3 becomes the Total of 56A, whether or not
    ''' the concept is flagged as captured. When all three are zero, the Total is untouched.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mTempConc.Item("56A").Cap1 <> 0 Then
                mTempConc.Item("56A").Total = mTempConc.Item("56A").Cap1
            ElseIf mTempConc.Item("56A").Cap2 <> 0 Then
                mTempConc.Item("56A").Total = mTempConc.Item("56A").Cap2
            ElseIf mTempConc.Item("56A").Cap3 <> 0 Then
                mTempConc.Item("56A").Total = mTempConc.Item("56A").Cap3
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the Total of 56B. When the concept is captured, the first nonzero Cap value is used,
    ''' and the result is 0 when all are zero. Otherwise the charge depends on the Total of 56, so
    ''' d_56_CREDITO_INFONAVIT_ must run first. The annual collection mANUALES supplies the amount
    ''' already accumulated in the bimestre.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                , ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempPeriodo As CLS_PERIODO = mPERIODO
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mConAn As CLS_COLLECTION_CONCEPTOS = mANUALES

            If mTempConc.Item("56B").Capturado Then
                If mTempConc.Item("56B").Cap1 <> 0 Then
                    mTempConc.Item("56B").Total = mTempConc.Item("56B").Cap1
                ElseIf mTempConc.Item("56B").Cap2 <> 0 Then
                    mTempConc.Item("56B").Total = mTempConc.Item("56B").Cap2
                ElseIf mTempConc.Item("56B").Cap3 <> 0 Then
                    mTempConc.Item("56B").Total = mTempConc.Item("56B").Cap3
                Else
                    mTempConc.Item("56B").Total = mTempConc.Item("56B").Cap1
                End If
            Else
                ' No charge applies when concept 56 produced nothing this period.
                If mTempConc.Item("56").Total <> 0 Then
                    'NO se puede aplicar mas si rebasa la poliza bimestral
                    Dim mACM = mConAn("56B").AcumuladoBimestral
                    ' The charge applies only while the bimestral accumulation is still below
                    ' PolizaSeguroInfonavit. Once it reaches or exceeds that amount, the Total is
                    ' 0.
                    If mACM < gPARAMS02.PolizaSeguroInfonavit Then
                        ' IsBimestreFin is tested first, so a period that both starts and ends a
                        ' bimestre charges only the remainder. For example, a policy of 15 with 5
                        ' already accumulated gives 10.
                        If mTempPeriodo.IsBimestreFin Then
                            mTempConc.Item("56B").Total = (gPARAMS02.PolizaSeguroInfonavit - mConAn("56B").AcumuladoBimestral)
                        ElseIf mTempPeriodo.IsBimestreInicio Then
                            ' The first period of a bimestre charges the full policy amount,
                            ' regardless of the accumulation read above.
                            mTempConc.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            mTempConc.Item("56B").Total = (gPARAMS02.PolizaSeguroInfonavit - mConAn("56B").AcumuladoBimestral)
                        End If
                    Else
                        mTempConc.Item("56B").Total = 0
                    End If
                Else
                    mTempConc.Item("56B").Total = 0
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the Total of 57. Cap1 is used when it is nonzero or when the concept is captured, so a
    ''' captured zero sets the Total to 0. Otherwise Cap2, then Cap3, is used if nonzero, and when
    ''' both are zero the Total is not written.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (mTempConc.Item("57").Cap1 <> 0) Or (mTempConc.Item("57").Capturado) Then
                mTempConc.Item("57").Total = mTempConc.Item("57").Cap1
            Else
                If mTempConc.Item("57").Cap2 <> 0 Then
                    mTempConc.Item("57").Total = mTempConc.Item("57").Cap2
                ElseIf mTempConc.Item("57").Cap3 <> 0 Then
                    mTempConc.Item("57").Total = mTempConc.Item("57").Cap3
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the Total of 58. When captured, it takes Cap1, or 0 if Cap1 is zero. Otherwise workers
    ''' whose trimmed type is SA or SB get CuotaSindicalMonto from gPARAMS02. Other types leave the
    ''' Total untouched. The method is Overridable, so a subclass can replace this rule.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                        , ByVal mPERIODO As CLS_PERIODO _
                                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mTempConc.Item("58").Capturado Then
                If mTempConc.Item("58").Cap1 <> 0 Then
                    mTempConc.Item("58").Total = mTempConc.Item("58").Cap1
                Else
                    mTempConc.Item("58").Total = 0
                End If
            Else
                If (mTRABAJADOR.TipoTrabajador.Trim() = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim() = "SB") Then
                    mTempConc.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the Total of 58A. When captured, it takes Cap1 or 0. Otherwise it charges
    ''' InscripcionSindical only when all three conditions below hold.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mTempConc.Item("58A").Capturado Then
                If mTempConc.Item("58A").Cap1 <> 0 Then
                    mTempConc.Item("58A").Total = mTempConc.Item("58A").Cap1
                Else
                    mTempConc.Item("58A").Total = 0
                End If
            Else
                ' The three conditions are: the last movement is "A" in any letter case (a Nothing
                ' movement fails through AndAlso); the type is SA or SB; and either the last
                ' movement date lies within the period or DPEND is positive. The inner And binds
                ' tighter than Or, so the two date bounds form one test.
                If ((mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper() = "A") And ((mTRABAJADOR.TipoTrabajador.Trim() = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim() = "SB")) And ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or (mTempConc.Item("DPEND").Total > 0))) Then
                    mTempConc.Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the Total of 58B. When captured, it takes Cap1 or 0. Otherwise any worker whose trimmed
    ''' type starts with "S" is charged the fixed 2.5, and other workers leave the Total untouched.
    ''' The method is Overridable.
    ''' </summary>
    Public Overridable Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                                    , ByVal mPERIODO As CLS_PERIODO _
                                                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mTempConc.Item("58B").Capturado Then
                If mTempConc.Item("58B").Cap1 <> 0 Then
                    mTempConc.Item("58B").Total = mTempConc.Item("58B").Cap1
                Else
                    mTempConc.Item("58B").Total = 0
                End If
            Else
                If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then mTempConc.Item("58B").Total = 2.5
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the Total of 59. When captured, it takes Cap1 or 0. Otherwise, for workers whose type
    ''' is neither SB nor CE, it charges 20% of the daily base for each day of DVIG plus DPEND. This
    ''' applies only when the daily salary exceeds the limit and DescuentoComedor is enabled.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                 , ByVal mPERIODO As CLS_PERIODO _
                                 , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTemp As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDiasAComer As Double
            Dim mDiasFaltas As Double = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            ' AplicaUma "SI" selects UMA_Diario as the daily base. Any other value selects
            ' SalarioMinimoDf.
            Dim mSalMin As Double = IIf(mCONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The limit is twice the base raised by 20%. For example, a base of 200 gives 200 × 2
            ' × 1.2 = 480.
            Dim mLimite As Double = (mSalMin * 2) * 1.2

            If mTempConc.Item("59").Capturado Then
                If mTempConc.Item("59").Cap1 <> 0 Then
                    mTempConc.Item("59").Total = mTempConc.Item("59").Cap1
                Else
                    mTempConc.Item("59").Total = 0
                End If
            ElseIf (mTemp.TipoTrabajador.Trim() <> "SB") And (mTemp.TipoTrabajador.Trim() <> "CE") Then
                ' The comparison is strict, so a daily salary exactly equal to the limit is not
                ' charged. For example, a salary of 500 against a limit of 480 with 7 days gives
                ' 200 × 0.2 × 7 = 280.
                If mTemp.SueldoDiario > mLimite Then
                    If gPARAMS02.DescuentoComedor Then
                        mDiasAComer = mTempConc.Item("DVIG").Total + mTempConc.Item("DPEND").Total
                        mTempConc.Item("59").Total = mSalMin * 0.2 * mDiasAComer
                    End If
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the Total of 60. When captured, the first nonzero Cap value is used, and the Total
    ''' stays untouched when all three are zero. Otherwise SA and SB workers get
    ''' SeguroVidaSindicato, and every other type is set to 0. The method is Overridable.
    ''' </summary>
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                            , ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mTempConc.Item("60").Capturado Then
                If mTempConc.Item("60").Cap1 <> 0 Then
                    mTempConc.Item("60").Total = mTempConc.Item("60").Cap1
                ElseIf mTempConc.Item("60").Cap2 <> 0 Then
                    mTempConc.Item("60").Total = mTempConc.Item("60").Cap2
                ElseIf mTempConc.Item("60").Cap3 <> 0 Then
                    mTempConc.Item("60").Total = mTempConc.Item("60").Cap3
                End If
            Else
                If (mTRABAJADOR.TipoTrabajador.Trim() = "SA") Or (mTRABAJADOR.TipoTrabajador.Trim() = "SB") Then
                    mTempConc.Item("60").Total = gPARAMS02.SeguroVidaSindicato
                Else
                    mTempConc.Item("60").Total = 0
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The first nonzero value among Cap1, Cap2 and Cap3 becomes the Total of 60A, regardless of
    ''' the captured flag. All zeros leave the Total untouched.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mTempConc.Item("60A").Cap1 <> 0 Then
                mTempConc.Item("60A").Total = mTempConc.Item("60A").Cap1
            ElseIf mTempConc.Item("60A").Cap2 <> 0 Then
                mTempConc.Item("60A").Total = mTempConc.Item("60A").Cap2
            ElseIf mTempConc.Item("60A").Cap3 <> 0 Then
                mTempConc.Item("60A").Total = mTempConc.Item("60A").Cap3
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same priority as 60A for concept 60B. Cap1 is checked first, then Cap2, then Cap3, and all
    ''' zeros leave the Total unchanged.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mTempConc.Item("60B").Cap1 <> 0 Then
                mTempConc.Item("60B").Total = mTempConc.Item("60B").Cap1
            ElseIf mTempConc.Item("60B").Cap2 <> 0 Then
                mTempConc.Item("60B").Total = mTempConc.Item("60B").Cap2
            ElseIf mTempConc.Item("60B").Cap3 <> 0 Then
                mTempConc.Item("60B").Total = mTempConc.Item("60B").Cap3
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same priority for concept 61. The first nonzero of Cap1, Cap2 and Cap3 is used, and all
    ''' zeros leave the Total unchanged.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mTempConc.Item("61").Cap1 <> 0 Then
                mTempConc.Item("61").Total = mTempConc.Item("61").Cap1
            ElseIf mTempConc.Item("61").Cap2 <> 0 Then
                mTempConc.Item("61").Total = mTempConc.Item("61").Cap2
            ElseIf mTempConc.Item("61").Cap3 <> 0 Then
                mTempConc.Item("61").Total = mTempConc.Item("61").Cap3
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Always writes the Total of 62: Cap1 when nonzero, otherwise 0. The captured flag and the
    ''' saldo collection play no part.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total = 0
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the Total of 63. When captured, it takes Cap1 or 0. Otherwise it starts from 0 and adds
    ''' one installment per saldo entry whose ClaveConcepto is "63", and the concept's Saldo records
    ''' the balance left after the charge.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mTempSaldo As CLS_SALDOS
            If mCONCEPTOS.Item("63").Capturado Then
                If mCONCEPTOS.Item("63").Cap1 <> 0 Then
                    mCONCEPTOS.Item("63").Total = mCONCEPTOS.Item("63").Cap1
                Else
                    mCONCEPTOS.Item("63").Total = 0
                End If
            Else
                mCONCEPTOS.Item("63").Total = 0
                ' A Nothing saldo collection leaves the Total at the 0 set just above.
                If mSALDOS IsNot Nothing Then
                    For Each mTempSaldo In mSALDOS
                        If mTempSaldo.ClaveConcepto = "63" Then
                            Dim mSaldoCaja As Double
                            ' If the balance after this installment would be negative or zero,
                            ' only the remaining balance is charged. For example, a Saldo of 100
                            ' with a Descuento of 30 charges 30 and leaves 70. A Saldo of 20 with
                            ' a Descuento of 30 charges 20 and leaves 0.
                            mSaldoCaja = mTempSaldo.Saldo - mTempSaldo.Descuento

                            mCONCEPTOS.Item("63").Total += IIf(mSaldoCaja > 0, mTempSaldo.Descuento, mTempSaldo.Saldo)
                            ' Saldo is overwritten for each matching entry, so with several "63"
                            ' entries it ends up holding the remainder of the last one, while the
                            ' Total sums all of them.
                            mCONCEPTOS.Item("63").Saldo = IIf(mSaldoCaja > 0, mSaldoCaja, 0)
                        End If
                    Next
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the Total of 64 only when the concept is captured: Cap1, or 0 when Cap1 is zero. A
    ''' concept that is not captured keeps whatever Total it already had.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("64").Capturado Then
                If mCONCEPTOS("64").Cap1 <> 0 Then
                    mCONCEPTOS("64").Total = mCONCEPTOS("64").Cap1
                Else
                    mCONCEPTOS("64").Total = 0
                End If
            End If
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only rule for concept 64A. It takes Cap1 or 0 when captured, and otherwise
    ''' leaves the Total untouched.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mTempConc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTempConc
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
            Exit Function
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function
End Class
