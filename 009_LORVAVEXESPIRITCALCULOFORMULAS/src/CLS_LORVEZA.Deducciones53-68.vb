' Computes the deduction amounts of one worker for one period by writing each result into the
' Total of a concept, looked up by code in the concepts collection; none of the functions sets a
' return value. Almost every method first checks for a manually captured amount (Capturado with
' Cap1, sometimes Cap2 or Cap3) and otherwise falls back to a formula built from other concept
' totals, worker fields, gPARAMS02 values, loan balances or annual accumulators. Several formulas
' read totals that other methods fill, so the calling order matters: fund 54B uses the 54 and 54A
' totals, and 56B depends on 56 already being set. Any exception is caught inside its own method
' and shown in a MessageBox, so later methods still run with whatever totals were written before
' the failure.
Imports System.Windows.Forms
Imports MinetraCore.v5._2._5._2
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Keeps concepts 53 and 45 equal. A nonzero captured Cap1 is written to both, an uncaptured 53
    ''' copies the 45 total, and a captured Cap1 of zero leaves both totals as they were.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    ' Concept 45 must already hold its total for this period, or 53 inherits a
                    ' stale or zero value.
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the 53 method but writes to two targets: a nonzero captured Cap1 goes into both
    ''' 54 and 54A, otherwise both take the 42 total. The extra parameters are not read.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' 54 and 54A come out equal, and the 54B method counts both, so with a 42
                    ' total of 100 the current period contributes 200 there.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 becomes the total even when it is zero. Without a capture the total is
    ''' computed only when the settlement's TipoFactor starts with "C". Any other factor leaves the
    ''' 54B total unchanged. Errors are reported under the label d_54B_DEVOLUCION_FONDO_AHORRO_.
    ''' </summary>
    Public Function d_54B_FONDO_AHORRO_TRABAJADOR_EMPRESA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            If mCONCEPTOS.Item("54B").Capturado Then
                If mCONCEPTOS.Item("54B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54B").Total = mCONCEPTOS.Item("54B").Cap1
                Else
                    mCONCEPTOS.Item("54B").Total = 0
                End If
            Else
                ' Trim runs before the first character is taken, so leading spaces in TipoFactor
                ' do not change the result.
                If Mid(mFINIQUITO.TipoFactor.Trim, 1, 1) = "C" Then
                    ' Annual 54 and 54A accumulations plus this period's 54 and 54A totals, less
                    ' the annual 71 accumulation. For example 1000 + 1000 + 100 + 100 - 200 gives
                    ' 2000, so the 54 method must run before this one.
                    mCONCEPTOS.Item("54B").Total = (mANUALES.Item("54").AcumuladoAnual + mANUALES.Item("54A").AcumuladoAnual +
                                                mCONCEPTOS.Item("54").Total + mCONCEPTOS.Item("54A").Total) - mANUALES.Item("71").AcumuladoAnual
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Acts only on a captured amount, which may be zero. When nothing is captured the 54C total
    ''' keeps whatever value it had.
    ''' </summary>
    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("54C").Capturado Then
                If mCONCEPTOS.Item("54C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54C").Total = mCONCEPTOS.Item("54C").Cap1
                Else
                    mCONCEPTOS.Item("54C").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is taken as it stands, including zero. Otherwise the amount comes from
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia. The worker's kardex is loaded first, and the income
    ''' and deduction totals must already be filled.
    ''' </summary>
    Public Function d_68_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("68").Capturado Then
                            mCONCEPTOS.Item("68").Total = mCONCEPTOS.Item("68").Cap1
                        Else
                            mTRABAJADOR.LoadKardexBasico()
                            ' Inside the nested With blocks the unqualified TipoNomina and Clave
                            ' belong to mPERIODO, not to the worker. The PERC, 51, 51A, 52 and
                            ' NOGR totals are passed in, and the six zero arguments sit between 52
                            ' and NOGR.
                            mCONCEPTOS.Item("68").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania,
                                                                          mTRABAJADOR.Clave, .TipoNomina, .Clave,
                                                                          mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total,
                                                                          mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total,
                                                                          0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total
                                                                          )
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Chooses the formula by the worker's TipoCredito: 1 or 4 for a percentage, 2 for a fixed
    ''' amount, 3 for a multiple of gPARAMS02.SalarioMinimoDf. Any other type leaves the 56 total
    ''' untouched. A captured Cap1 overrides all of them, and a zero capture clears the total.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mSD As Double
                    ' The days to charge. The 05A concept contributes its Cap1, not its Total,
                    ' while DVIG, DPEND and DVAC contribute totals. For example 14 + 1 + 0 + 0
                    ' gives 15 days.
                    Dim mDIASDESCUENTO As Double = .Item("DVIG").Total + .Item("05A").Cap1 + .Item("DPEND").Total + .Item("DVAC").Total
                    If .Item("56").Capturado Then
                        If .Item("56").Cap1 <> 0 Then
                            .Item("56").Total = .Item("56").Cap1
                        Else
                            .Item("56").Total = 0
                        End If
                    ElseIf mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then  'PORCENTAJE
                        ' ValorCredito is a percentage of integrated pay over the days. With
                        ' ValorCredito 20, SueldoIntegrado 300 and 15 days: 20 × 4500 / 100 = 900.
                        .Item("56").Total = (mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * mDIASDESCUENTO)) / 100
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then 'CUOTA
                        ' Prorates a 30-day amount over the days: 600 / (30 / 15) = 300. With zero
                        ' days, Double division gives 30 / 0 = Infinity, so the total becomes 0
                        ' instead of raising an error.
                        .Item("56").Total = mTRABAJADOR.ValorCredito / (30 / mDIASDESCUENTO)
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then ' VOSM
                        mSD = gPARAMS02.SalarioMinimoDf
                        ' Example: SalarioMinimoDf 200 and ValorCredito 3 give 200 × 3 / 30 = 20
                        ' per day, which is 300 over 15 days.
                        .Item("56").Total = ((mSD * mTRABAJADOR.ValorCredito / 30) * mDIASDESCUENTO)
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_56_PRESTAMOS_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' No Capturado check here. The first nonzero of Cap1, Cap2 and Cap3 becomes the total, and if
    ''' all three are zero the 56A total is left as it was.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Charges gPARAMS02.PolizaSeguroInfonavit only while concept 56 has a positive total for this
    ''' period, so the 56 method must run first. The charge is spread over the bimester against the
    ''' 56B bimonthly accumulation. Errors are reported under the label
    ''' d_56B_MANTENIMIENTO_VIVIENDA_.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                     )
        Try
            With mPERIODO
                With mCONCEPTOS
                    ' From here the unqualified .Item refers to mANUALES, so AcumuladoBimestral is
                    ' read from the annual collection and not from this period's concepts.
                    With mANUALES
                        If mCONCEPTOS.Item("56B").Capturado Then
                            If mCONCEPTOS.Item("56B").Cap1 <> 0 Then
                                mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                            ElseIf mCONCEPTOS.Item("56B").Cap2 <> 0 Then
                                mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap2
                            ElseIf mCONCEPTOS.Item("56B").Cap3 <> 0 Then
                                mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap3
                            Else
                                mCONCEPTOS.Item("56B").Total = mCONCEPTOS.Item("56B").Cap1
                            End If
                        ElseIf mPERIODO.IsBimestreInicio = True And mCONCEPTOS.Item("56").Total > 0 Then
                            mCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                        ElseIf (mCONCEPTOS.Item("56").Total > 0) And (.Item("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit) Then
                            If mPERIODO.IsBimestreFin = True Then
                                mCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("56B").AcumuladoBimestral
                            ElseIf (.Item("56B").AcumuladoBimestral + 3.25) <= gPARAMS02.PolizaSeguroInfonavit Then
                                mCONCEPTOS("56B").Total = 3.25
                            Else
                                mCONCEPTOS("56B").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("56B").AcumuladoBimestral
                            End If
                        Else
                            mCONCEPTOS.Item("56B").Total = 0

                        End If

                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured amount sets the total from its capture fields. Otherwise the total is rebuilt
    ''' from the worker's balances whose concept key is "57". A null balance collection gives a
    ''' total of 0.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("57").Capturado Then
                    If .Item("57").Cap1 <> 0 Or (.Item("57").Cap1 = 0) Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    ' The total is reset here but Saldo is not, so the remainders are added onto
                    ' whatever Saldo the concept already holds.
                    .Item("57").Total = 0
                    If mSALDOS IsNot Nothing Then
                        For Each mSALDO As CLS_SALDOS In mSALDOS
                            If mSALDO.ClaveConcepto = "57" Then
                                ' Each balance gives its regular Descuento while more than that
                                ' remains. Otherwise it gives the whole remainder, e.g. Saldo 500
                                ' and Descuento 200 charge 200 and leave 300, while Saldo 150
                                ' charges 150 and leaves 0. With several 57 balances the
                                ' remainders add up in Saldo.
                                Dim mDIFERENCIA As Double = mSALDO.Saldo - mSALDO.Descuento
                                .Item("57").Total += IIf(mDIFERENCIA > 0, mSALDO.Descuento, mSALDO.Saldo)
                                .Item("57").Saldo += IIf(mDIFERENCIA > 0, mDIFERENCIA, 0)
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
    ''' Overridable, so a derived class can replace this rule. The uncaptured formula applies only
    ''' to workers whose trimmed TipoTrabajador starts with "S". Other workers keep their existing
    ''' 58 total.
    ''' </summary>
    Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("58").Capturado Then
                            If mCONCEPTOS.Item("58").Cap1 <> 0 Then
                                mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                            Else
                                mCONCEPTOS.Item("58").Total = 0
                            End If
                        ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            ' The period amount is divided by the period's Dias (the innermost
                            ' With is mPERIODO) and multiplied by the days worked. With 100 over a
                            ' 15-day period and DVIG 10, DVAC 0, DPEND 0, DAUS 0: 100 / 15 × 10 ≈
                            ' 66.67.
                            mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto) / (.Dias)
                            Dim mDias As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DAUS").Total
                            mCONCEPTOS.Item("58").Total *= mDias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges gPARAMS02.InscripcionSindical to "S" workers based on their latest "R" and "A"
    ''' movements up to the period end. A capture overrides this, and a zero capture sets the total
    ''' to 0.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                    )
        Try
            With mCONCEPTOS

                With mTRABAJADOR
                    With mPERIODO
                        Dim mIngresoPeriodo As DataRow
                        ' Both movement lookups run before the capture check, so they are queried
                        ' even when the amount is captured.
                        mIngresoPeriodo = mTRABAJADOR.GetUltimoMovimiento(mPERIODO.FechaFinal, "R")
                        Dim mMovimientoIngreso As DataRow
                        mMovimientoIngreso = mTRABAJADOR.GetUltimoMovimiento(mPERIODO.FechaFinal, "A")
                        If mCONCEPTOS.Item("58A").Capturado Then
                            If mCONCEPTOS.Item("58A").Cap1 <> 0 Then
                                mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                            Else
                                mCONCEPTOS.Item("58A").Total = 0
                            End If
                        ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            ' When an "R" movement exists, the total is set to 0 unless its date
                            ' is on or after the latest "A" date, in which case it is left
                            ' unchanged. The inscription amount is never charged on this path.
                            If Not mIngresoPeriodo Is Nothing Then

                                If Not (mIngresoPeriodo("fecha_movimiento") >= mMovimientoIngreso("fecha_movimiento") And
                                    (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S")) Then
                                    mCONCEPTOS.Item("58A").Total = 0
                                End If
                            ElseIf Not mMovimientoIngreso Is Nothing Then
                                ' VB gives And higher precedence than Or, so this evaluates as
                                ' (the "A" date falls within the period and the worker is "S") or
                                ' (DPEND total > 0 or 05 Cap1 > 0).
                                If mMovimientoIngreso("fecha_movimiento") <= .FechaFinal And
                                mMovimientoIngreso("fecha_movimiento") >= .FechaInicial And
                                Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Or
                                (mCONCEPTOS.Item("DPEND").Total > 0 Or mCONCEPTOS.Item("05").Cap1 > 0) Then

                                    mCONCEPTOS.Item("58A").Total = gPARAMS02.InscripcionSindical
                                End If

                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured Cap1 is used as it stands. Uncaptured "S" workers get a fixed total of 2, and all
    ''' other workers keep their existing 58B total.
    ''' </summary>
    Public Function d_58B_CUOTA_SERVICROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS
                                      )
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("58B").Capturado Then
                        mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                    ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mCONCEPTOS.Item("58B").Total = 2
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_SERVICROC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The uncaptured amount is 0.2 times gPARAMS02.SalarioMinimoDf for each counted day. A
    ''' captured Cap1 of zero clears the total.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCantidad, mSM, mVR, mVRI As Double
                mVRI = (.Item("DVIG").Total - .Item("DDESC").Total)
                mSM = gPARAMS02.SalarioMinimoDf
                mVR = mSM * 0.2 / 8.33
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    mCantidad = mVRI + .Item("DPEND").Total + .Item("05A").Cap1
                    ' Days are DVIG minus DDESC, plus DPEND, plus the 05A Cap1. With a minimum of
                    ' 200, DVIG 15, DDESC 2, DPEND 1 and 05A Cap1 0: 40 × 14 = 560.
                    .Item("59").Total = (mSM * 0.2) * mCantidad

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable. A captured amount takes the first nonzero of Cap1 to Cap3, and if all three are
    ''' zero the total is left as it was. Uncaptured "S" workers get gPARAMS02.SeguroVidaSindicato
    ''' and all others get 0.
    ''' </summary>
    Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("60").Capturado Then
                        If mCONCEPTOS.Item("60").Cap1 <> 0 Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap1
                        ElseIf mCONCEPTOS.Item("60").Cap2 <> 0 Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap2
                        ElseIf mCONCEPTOS.Item("60").Cap3 <> 0 Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap3
                        End If
                    ElseIf Mid(.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mCONCEPTOS.Item("60").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        mCONCEPTOS.Item("60").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule as 56A, with no Capturado check. When all three captures are zero
    ''' the 60A total is not changed.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                         )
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
    ''' Takes the first nonzero capture with no Capturado check. If Cap1 to Cap3 are all zero, the
    ''' 60B total is not changed.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3, otherwise the 61 total is unchanged. Errors
    ''' are reported under the label d_61_PAGO_X_CHEQUE_().
    ''' </summary>
    Public Function d_61_ANTICIPO_DE_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Turns the captured Cap1 into an amount.
    ''' </summary>
    Public Function d_61A_DIAS_PAGADOS_DE_MAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61A").Cap1 <> 0 Or .Item("61A").Cap1 = 0 Then
                        ' When the concept has nonzero Dias, Cap1 is treated as a day count and
                        ' multiplied by the worker's SueldoDiario, so 2 days at 300 give 600.
                        ' Otherwise Cap1 is used directly as the amount.
                        If .Item("61A").Dias <> 0 Or .Item("61A").Dias <> 0 Then
                            'Salario x Dias
                            .Item("61A").Total = .Item("61A").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("61A").Total = .Item("61A").Cap1
                        End If

                    ElseIf .Item("61A").Cap2 <> 0 Then
                        .Item("61A").Total = .Item("61A").Cap2
                    ElseIf .Item("61A").Cap3 <> 0 Then
                        .Item("61A").Total = .Item("61A").Cap3
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61A_DIAS_PAGADOS_DE_MAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero capture rule with no Capturado check. When all three captures are zero
    ''' the 61B total is not changed.
    ''' </summary>
    Public Function d_61B_AGUINALDOS_PAGADOS_DE_MAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61B").Cap1 <> 0 Then
                    .Item("61B").Total = .Item("61B").Cap1
                ElseIf .Item("61B").Cap2 <> 0 Then
                    .Item("61B").Total = .Item("61B").Cap2
                ElseIf .Item("61B").Cap3 <> 0 Then
                    .Item("61B").Total = .Item("61B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61B_AGUINALDOS_PAGADOS_DE_MAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like the FONACOT method but for balances whose concept key is "62". A captured Cap1
    ''' becomes the total, including zero. Errors are reported under the label
    ''' d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_.
    ''' </summary>
    Public Function d_62_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("62").Capturado Then
                If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                    mCONCEPTOS.Item("62").Total = mCONCEPTOS.Item("62").Cap1
                Else
                    mCONCEPTOS.Item("62").Total = 0
                End If
            Else
                ' Only Total is reset. Saldo keeps its prior value and each matching balance adds
                ' its remainder to it.
                mCONCEPTOS.Item("62").Total = 0
                If mSALDOS IsNot Nothing Then
                    For Each mSALDO As CLS_SALDOS In mSALDOS
                        If mSALDO.ClaveConcepto = "62" Then
                            ' Same rule as FONACOT: Saldo 500 with Descuento 200 charges 200 and
                            ' leaves 300. Saldo 150 charges 150 and leaves 0. The matching
                            ' balances' remainders add up in Saldo.
                            Dim mDIFERENCIA As Double = mSALDO.Saldo - mSALDO.Descuento
                            mCONCEPTOS.Item("62").Total += IIf(mDIFERENCIA > 0, mSALDO.Descuento, mSALDO.Saldo)
                            mCONCEPTOS.Item("62").Saldo += IIf(mDIFERENCIA > 0, mDIFERENCIA, 0)
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
End Class
