' Computes payroll concepts for one worker and one period, one concept code per function, in the
' shared CLS_COLLECTION_CONCEPTOS. Each function writes Total, Exento and Gravado back into that
' collection rather than handing back a computed value. When a concept is marked Capturado, its
' captured fields drive the result: usually Cap1 is days multiplied by SueldoDiario and Cap2 is a
' direct amount. Otherwise the days come from companion counter concepts such as DVIG, SEPD or
' DIASF, which must already hold the period's figures. Those counters, the gPARAMS02 settings and
' the DNOM and SEPD entries shared by the salary and seventh-day functions are the state that
' makes call order matter.
Imports LORVAVEX.ESPIRIT


Partial Public Class CLS_DISENO
    Implements I_FORMULARIO
    Dim OPERACION As String

    ''' <summary>
    ''' Salary concept 01. Captured: Cap1 days times SueldoDiario, else Cap2 as the amount, else 0;
    ''' captured days also overwrite DNOM. Not captured: days are copied from DVIG into Cap1, and
    ''' payroll types 4 and 5 get a minimum-wage floor or a reduction. DNOM is assigned here while
    ''' p_02_SeptimoDia adds to it, so this function must run first for captured seventh-day days to
    ''' accumulate. Any exception is shown in a MessageBox and swallowed, which can leave 01 partly
    ''' updated.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                    ByVal modo As String) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' Cap1 wins over Cap2: if both are non-zero, the amount in Cap2 is
                        ' ignored.
                        If mCONCEPTOS.Item("01").Capturado = True Then
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                mCONCEPTOS.Item("01").Total = 0
                            End If
                        Else

                            ' With DVIG captured, the period's days are taken as given, and no
                            ' kardex or salary-validity lookup is done.
                            If mCONCEPTOS.Item("DVIG").Capturado = True Then
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1

                            Else
                                ' The days are stored in Cap1 before the lookup, so the Else
                                ' branch below can multiply by them.
                                mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                                mTRABAJADOR.LoadKardexBasico()

                                ' n reports whether salary-validity movements apply for this
                                ' company and payroll type. The trimmed TipoNomina string is
                                ' passed on to the next call as well.
                                Dim n As Boolean = mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim())

                                ' Only in mode "N" with n True is the total taken from
                                ' vig_sueldo_diario after the movement call. Otherwise it is plain
                                ' days times SueldoDiario. For example, 7 days at 300 gives 2100.
                                If n = True And modo = "N" Then

                                    'Si la fecha de movimiento si se encuentra en el periodo
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())

                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                                Else

                                    mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1

                                End If


                            End If

                            'Validar sueldo minimo 2022
                            If mTRABAJADOR.ClaveTipoNomina.Trim() = "5" Or mTRABAJADOR.ClaveTipoNomina.Trim() = "4" Then

                                ' Applies only on the non-captured path. If half the daily salary
                                ' is at or below the minimum wage, the total is replaced by the
                                ' minimum wage times the DVIG days, even if the vig_sueldo_diario
                                ' result was used above. For example, SueldoDiario 500 with a
                                ' minimum of 250 gives 250 <= 250, so 7 days pay 1750.
                                If mTRABAJADOR.SueldoDiario / 2 <= gPARAMS02.SalarioMinimoDf Then


                                    mCONCEPTOS.Item("01").Total = gPARAMS02.SalarioMinimoDf * mCONCEPTOS.Item("DVIG").Total
                                Else
                                    ' Above the floor, the total already computed is scaled: 50%
                                    ' when CategoriaFactor is "S", 42% otherwise. For example, 7
                                    ' days at 600 is 4200, which becomes 2100 or 1764.
                                    mCONCEPTOS.Item("01").Total = IIf(mTRABAJADOR.CategoriaFactor.Trim() = "S", (mCONCEPTOS.Item("01").Total * 0.5), (mCONCEPTOS.Item("01").Total * 0.42))
                                End If

                            End If

                        End If
                        ' Exento is always 0, so the whole salary total is reported as Gravado.
                        mCONCEPTOS.Item("01").Exento = 0
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fees concept 01A. Only a captured Cap1 sets the total; when not captured, Total keeps
    ''' whatever the collection already held. Exento is 0, so Gravado equals Total.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("01A").Capturado = True Then
                    .Item("01A").Total = .Item("01A").Cap1
                End If

                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    Public Function p_01B_IVAHonorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                Else
                    ' Not captured: 16% of 01A's Cap1, not of 01A's Total. For example, Cap1 10000
                    ' gives 1600. Because p_01A_Honorarios never changes Cap1, this result does
                    ' not depend on whether that function ran first.
                    .Item("01B").Total = .Item("01A").Cap1 * 0.16
                End If
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_IVAHonorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Contingency salary concept 01C. A captured Cap1 is taken as the amount. Otherwise the
    ''' minimum wage from gPARAMS02 is multiplied by the DVIG days, for example 250 times 7 = 1750.
    ''' The modo argument plays no part in the result.
    ''' </summary>
    Public Function p_01C_Sueldo_Contingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal modo As String) As Object

        Try

            With mCONCEPTOS

                If .Item("01C").Capturado = True Then
                    .Item("01C").Total = .Item("01C").Cap1
                Else
                    .Item("01C").Total = gPARAMS02.SalarioMinimoDf * .Item("DVIG").Total
                End If

                .Item("01C").Exento = 0
                .Item("01C").Gravado = .Item("01C").Total - .Item("01C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seventh-day concept 02. Captured days are also added to DNOM (after p_01_Sueldo assigned it)
    ''' and written to SEPD's Total. Non-captured days come from SEPD, and the
    ''' gPARAMS02.PagoVigencia setting selects which SEPD field is read.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' += accumulates onto the DNOM value set by p_01_Sueldo; running this
                        ' function first would let p_01_Sueldo overwrite the days added here.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' Only the exact string "NO" reads SEPD.Cap1. Any other value, including lower
                    ' case, reads SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
            End With

            mCONCEPTOS.Item("02").Exento = 0
            mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified-absence deduction 02A, always stored as a negative total. Captured Cap1 days are
    ''' echoed into DIASF so other code sees the same count, and cost days times SueldoDiario. A
    ''' captured Cap2 amount is taken as entered and then made negative. Not captured, the days come
    ''' from DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: 2 days at 300 gives -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Sign rule: a captured positive Cap2 such as 450 becomes -450. A negative
                    ' entry is kept as is.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    ' Cap1 mirrors DIASF so the days shown match the deduction; zero DIASF days
                    ' give a zero total.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' General-illness incapacity deduction 02B, the same negative-days pattern as 02A, with DINCAP
    ''' as its day counter. Captured Cap1 is written into DINCAP; captured Cap2 is forced negative.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Keeps the deduction negative whichever captured field produced it.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity incapacity deduction 02C, the same negative-days pattern as 02A, with DIASM as its
    ''' day counter. For example, 3 days at 400 gives -1200.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Keeps the deduction negative whichever captured field produced it.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk incapacity deduction 02D, the same negative-days pattern as 02A, with DIAST as its
    ''' day counter. A captured Cap2 amount does not update DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Keeps the deduction negative whichever captured field produced it.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Solidarity-leave deduction 02E, the same negative-days pattern as 02A, with DIASO as its day
    ''' counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Keeps the deduction negative whichever captured field produced it.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid-leave deduction 02F, the same negative-days pattern as 02A, with DIASP as its day
    ''' counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Keeps the deduction negative whichever captured field produced it.
                    If .Total > 0 Then
                        .Total = .Total * -1
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tardiness deduction 02G. Here Cap2 means hours and Cap3 means minutes, not an amount as in
    ''' the other concepts. An hour is SueldoDiario/8 and a minute is SueldoDiario/480, and the
    ''' three parts are summed as negatives.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The three partial amounts start at 0, so a field left at zero adds nothing to the sum.
        Dim tmpRetardosDias As Double = 0
        Dim tmpRetardosHoras As Double = 0
        Dim tmpRetardosMinutos As Double = 0
        Try
            'el Concepto 02G funciona de manera diferente a los demas que se calculan en dias y en horas / minutos  
            'para esto se le unificaran los campos cap1 y cap2 siendo el cap1 dias y el cap2 horas y el cap3 minutos
            'para el resto del calculo tomara los valores unificados como si fueran campos independientes.

            With mCONCEPTOS("02G")

                If .Capturado Then 'Si esta capturado

                    ' DIASR is zeroed when captured, so captured tardiness is not echoed into the
                    ' day counter, unlike the 02A–02F pattern.
                    mCONCEPTOS("DIASR").Total = 0

                    'DIAS
                    If .Cap1 <> 0 Then
                        tmpRetardosDias = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    End If

                    'HORAS
                    If .Cap2 <> 0 Then
                        tmpRetardosHoras = (.Cap2 * (mTRABAJADOR.SueldoDiario / 8)) * -1
                    End If

                    'MINUTOS
                    If .Cap3 <> 0 Then
                        tmpRetardosMinutos = (.Cap3 * ((mTRABAJADOR.SueldoDiario / 8) / 60)) * -1
                    End If

                    ' Example at SueldoDiario 400: 1 day, 2 hours and 30 minutes give -400 - 100 -
                    ' 25 = -525.
                    .Total = tmpRetardosDias + tmpRetardosHoras + tmpRetardosMinutos


                Else

                    ' Not captured, only whole days from DIASR are charged; hours and minutes play
                    ' no part.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = (mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suspension deduction 02H. Captured Cap1 days are written into DIASS and charged negatively.
    ''' Otherwise Cap2, then Cap3, is taken as the amount.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ' Unlike 02A–02G, captured Cap2 and Cap3 amounts are stored with the sign they
                    ' were entered with.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid-leave concept 02I, a positive earning. Captured Cap1 days are written into DIASC and
    ''' cost days times SueldoDiario, or Cap2 is taken as the amount. Not captured, the days come
    ''' from DIASC.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity-leave concept 02P, a positive earning with the same shape as 02I and DPXP as its
    ''' day counter. For example, 5 days at 300 gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending-hours adjustment 02Q, a positive earning that uses the same days/hours/minutes split
    ''' as 02G. There is no non-captured branch, so an uncaptured 02Q keeps its existing Total.
    ''' </summary>
    Public Function p_02Q_Ajuste_Horas_Pendiente_Pago(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim tmpAjusteHorasPorPagarDias As Double = 0
        Dim tmpAjusteHorasPorPagarHoras As Double = 0
        Dim tmpAjusteHorasPorPagarMinutos As Double = 0
        Try


            With mCONCEPTOS("02Q")

                If .Capturado Then 'Si esta capturado

                    'DIAS
                    If .Cap1 <> 0 Then
                        tmpAjusteHorasPorPagarDias = .Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    'HORAS
                    If .Cap2 <> 0 Then
                        tmpAjusteHorasPorPagarHoras = (.Cap2 * (mTRABAJADOR.SueldoDiario / 8))
                    End If

                    'MINUTOS
                    If .Cap3 <> 0 Then
                        tmpAjusteHorasPorPagarMinutos = (.Cap3 * ((mTRABAJADOR.SueldoDiario / 8) / 60))
                    End If

                    ' Example at SueldoDiario 400: 3 hours give 3 times 50 = 150. Adding 15
                    ' minutes gives 12.5 more, for a total of 162.5.
                    .Total = tmpAjusteHorasPorPagarDias + tmpAjusteHorasPorPagarHoras + tmpAjusteHorasPorPagarMinutos


                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02Q_Ajuste_Horas_Pendiente_Pago : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Absence adjustment 02R, a positive amount: captured Cap1 days times SueldoDiario, or Cap2 as
    ''' the amount. No day counter is read or written, and an uncaptured 02R keeps its existing
    ''' Total.
    ''' </summary>
    Public Function p_02R_Ajuste_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("02R")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_02R_Ajuste_Faltas : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Commissions concept 03. Only a captured Cap1 sets the amount; an uncaptured 03 keeps its
    ''' existing Total. Exento is 0, so the whole total is Gravado.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("03").Capturado = True Then
                    .Item("03").Total = .Item("03").Cap1
                End If
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Quarter-hour overtime concept 04. Captured Cap1 units are priced at gPARAMS02.CuartosExtras,
    ''' or Cap2 is used as the amount. Otherwise the count and cost come from
    ''' CLS_CALCULO.CalculoCuartosExtras for this worker and period.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim dt_quadruples As New DataTable
        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    With mPERIODO


                        Dim dr As DataRow
                        Dim dMontoQuadruples As Double = 0
                        Dim iHorasQuadruples As Integer = 0


                        ' Resets the total so that a Nothing result from the lookup, or a captured
                        ' concept with both fields zero, leaves 04 at 0 instead of a stale value.
                        mCONCEPTOS.Item("04").Total = 0

                        If mCONCEPTOS.Item("04").Capturado = True Then

                            If mCONCEPTOS.Item("04").Cap1 <> 0 Then
                                ' Example: 4 units with CuartosExtras at 50 gives 200.
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            ElseIf mCONCEPTOS.Item("04").Cap2 <> 0 Then
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap2
                            Else
                                mCONCEPTOS.Item("04").Total = 0
                            End If

                        Else

                            ' The query is scoped by company, worker key, the period's start and
                            ' end dates, the CuartosExtras parameter and the upper-cased form key.
                            dt_quadruples = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), mTRABAJADOR.Clave.Trim(), mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper().Trim())

                            If dt_quadruples IsNot Nothing Then

                                ' Only the first row is read. An empty table leaves both locals at
                                ' 0, so Cap1 and Total become 0.
                                If dt_quadruples.Rows.Count > 0 Then
                                    dr = dt_quadruples.Rows.Item(0)
                                    ' A DBNull column counts as 0. TOTAL_CUARTOS is assigned to an
                                    ' Integer, so a fractional count is rounded by the implicit
                                    ' conversion.
                                    dMontoQuadruples = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                                    iHorasQuadruples = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                                End If

                                mCONCEPTOS.Item("04").Cap1 = iHorasQuadruples
                                mCONCEPTOS.Item("04").Total = dMontoQuadruples

                            End If

                        End If

                        ' Exento stays 0, so the whole overtime amount is Gravado.
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
