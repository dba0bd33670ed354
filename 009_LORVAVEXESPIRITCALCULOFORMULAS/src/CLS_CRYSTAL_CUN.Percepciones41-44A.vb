' Computes payroll concepts 41 through 44A for one worker by reading and writing entries of the
' shared concept collection mCONCEPTOS, which is keyed by concept code. Most methods follow one
' pattern: a captured concept takes its amount from Cap1, Cap2 or Cap3; otherwise the amount comes
' from worker data, gPARAMS02 settings and other concepts; finally Exento and Gravado are set.
' Several methods add their result into PGR1, and concept 42 also writes EX42, PSGR and possibly
' concept 13, so these totals depend on which methods run and in what order. Any exception is
' shown in a MessageBox and swallowed, so concepts can be left partly updated while the
' calculation goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.VARIABLES

Partial Public Class CLS_CRYSTAL_CUN : Implements I_FORMULARIO

#Region "40"

#Region "40A_PremioAsistencia"

    ''' <summary>
    ''' Sets concept 41 from the first nonzero capture. Otherwise it multiplies a daily base by a
    ''' rate and by the days DVIG minus DAUS, then caps the result at the daily base times DNOM. The
    ''' base is gPARAMS02.UMA_Diario when concept 41 has AplicaUma equal to "SI", and
    ''' gPARAMS02.SalarioMinimoDf otherwise. Example cap: a base of 100 and DNOM of 15 give a tope
    ''' of 1500.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            '---11 de ENERO 
            Dim mPremioDiario, mPremioMexico, mTope As Double
            Dim mDNOM As Double
            Dim mconcepto As CLS_CONCEPTO

            ' IIf evaluates both branches before choosing one, and only the exact text "SI"
            ' selects UMA_Diario.
            mPremioDiario = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mPremioMexico = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mDNOM = mCONCEPTOS("DNOM").Total
            mTope = mPremioDiario * mDNOM


            mconcepto = mCONCEPTOS("41")
            With mconcepto
                ' Captured values are checked in the order Cap1, Cap2, Cap3, and the first nonzero
                ' one is used. A captured amount bypasses the tope applied below.
                If .Capturado Then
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
                    ' CategoriaFactor is trimmed before it is compared with "C". For category C, a
                    ' positive PremioAsistenciaCp rate takes priority over the fixed
                    ' PremioAsistenciaCc amount. If neither is positive, Total keeps the value it
                    ' already had.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            ' Example: base 100, PremioAsistenciaCp 0.1, DVIG 15 and DAUS 2 give
                            ' 100 * 0.1 * 13 = 130.
                            .Total = mPremioDiario * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            ' PremioAsistenciaSc is prorated over 15 days: with Sc 300 and DVIG
                            ' minus DAUS of 13, the result is 300 / 15 * 13 = 260. The rate
                            ' PremioAsistenciaSp applies only when Sc is not positive.
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mPremioDiario * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If
                    End If

                    ' A result equal to or above the tope is replaced by it, so 1600 against a
                    ' tope of 1500 becomes 1500.
                    If .Total >= mTope Then
                        .Total = mTope
                    End If

                End If
                ' Exento is always zero here, so the whole Total becomes Gravado in both the
                ' captured and the computed case.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 41A from a capture, or leaves its existing Total. It then adds fixed month-end amounts
    ''' for certain positions in company "012", copies the result into 53E and accumulates it into
    ''' PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only Cap1 and Cap2 are consulted. Cap2 wins when it is nonzero, and otherwise
                ' Cap1 is used even if it is zero. When 41A is not captured, Total is not reset,
                ' so the amounts below add onto its prior value.
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' The extra amounts apply only when the trimmed company key is "012" and the
                ' period is flagged IsMesFin. VB And evaluates both sides.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then

                    ' Mid takes three characters starting at position 5 of the trimmed position
                    ' key, so "ABCD605X" yields "605" and adds 100. A key shorter than five
                    ' characters yields an empty string and matches nothing. The three code groups
                    ' do not overlap, so at most one amount is added.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten with the final 41A Total, but PGR1 is increased. Running this
                ' method twice in one calculation therefore adds 41A to PGR1 twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total


                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 41B from Cap1 when it is captured. Otherwise, only for company "005" with branch "005",
    ''' it copies Cap1 of concept 40B, reading 40B's captured value rather than its Total. For every
    ''' other worker, an uncaptured 41B keeps its existing Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        .Item("41B").Total = .Item("40B").Cap1
                    End If


                End If
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 41C as a number of days times SueldoDiario, mirrors it into 40B, and then adds 41C
    ''' into PGR1. Captured example: a Cap1 of 2 and a SueldoDiario of 400 give 800, and 40B
    ''' receives the same 800 with Exento 0.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario

                    'AGREGAMOS( PARA PASAR EL EXENTO A LA 40B
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                Else
                    ' The automatic amount applies only when all of these hold: company "002",
                    ' CategoriaFactor exactly "S" (compared without trimming), TipoTrabajador
                    ' "SNA" or "SPA", and department "304" or "1022". Other uncaptured workers
                    ' keep their existing 41C, and 40B is not touched.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And
                   mTRABAJADOR.CategoriaFactor = "S" And
                   (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                   (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") _
                Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' One day of SueldoDiario survives only when DAUS equals DIASO and DIASR
                        ' is zero. DAUS 1 with DIASO 1 keeps it, while DAUS 2 with DIASO 1 sets it
                        ' to 0. 40B then receives the same value, including zero.
                        If ((.Item("DAUS").Total - .Item("DIASO").Total) <> 0) Or
                           (.Item("DIASR").Total <> 0) _
                        Then .Item("41C").Total = 0

                        'AGREGAMOS( PARA PASAR EL EXENTO A LA 40B
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    End If

                End If

                ' PGR1 is increased on every path, including when 41C is zero or was left
                ' unchanged.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 41D and 41E share one pattern. A captured Cap1 replaces Total, and an uncaptured
    ''' concept keeps its existing Total. In both cases the amount is added into PGR1, with Exento
    ''' 0.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 41D, applied to concept 41E.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "42_FondoAhorro"
    ''' <summary>
    ''' Computes concept 42 from SueldoDiario, a day count and a percentage, then caps it by a
    ''' per-day amount derived from a daily base. It splits the result into Exento, limited by what
    ''' remains of the exempt amount after the EX42 AcumuladoMensual, and the taxable remainder
    ''' PSGR. MOD_CALCULO is a String. The value "F" drops vacation days and, unless concept 42 is
    ''' marked IsFiniquito, zeroes the contribution.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO$)
        Try

            Dim mUMA As Double
            Dim mUMAtope As Double
            Dim mDiasBase As Double
            Dim mPorcentaje As Double
            Dim mAportacion As Double
            Dim mExento_Real As Double
            Dim mAportacion_Real As Double
            Dim mDVAC As Double
            '---LOS DIAS CON AUSENTISMO(NO GENERA FONDO)
            Dim mDiasSinFondo As Double = 0
            '---LOS DIAS CON PERMISO(SI GENERA FONDO
            Dim mDiasPermiso As Double = 0

            With mCONCEPTOS

                mUMA = IIf(.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Exento_UMA is used directly as a Boolean, so the exempt-limit base mUMAtope can
                ' differ from the contribution base mUMA, which is chosen by AplicaUma.
                mUMAtope = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                mDVAC = .Item("DVAC").Total
                ' When MOD_CALCULO is "F", DVAC is dropped from both the contribution cap and the
                ' day count.
                If MOD_CALCULO = "F" Then mDVAC = 0

                ' The monthly cap is base * 30 * 10 * 0.13. It is turned into a daily figure and
                ' multiplied by the days DNOM + DVAC + SEPD + DPEND + DIASO. Example: a base of
                ' 100 gives 3900 a month and 130 a day, so 15 days give 1950.
                mAportacion_Real = mUMA * 30 * 10 * 0.13
                mAportacion_Real = (mAportacion_Real / 30) * (.Item("DNOM").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                ' The exempt limit uses the same formula on mUMAtope, minus the EX42
                ' AcumuladoMensual from mANUALES, and never drops below zero. With 2000 already
                ' used, 3900 leaves 1900; with 4000 used, it leaves 0.
                mExento_Real = mUMAtope * 30 * 10 * 0.13
                mExento_Real -= mANUALES.Item("EX42").AcumuladoMensual
                mExento_Real = IIf(mExento_Real <= 0, 0, mExento_Real)


                mDiasBase = mPERIODO.Dias

                ' A captured 42 uses only Cap1. Its amount is neither capped nor limited, and
                ' Exento is set to the whole captured amount.
                If mCONCEPTOS("42").Capturado Then

                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        mAportacion = mCONCEPTOS("42").Total
                    Else
                        mAportacion = 0
                        mCONCEPTOS("42").Total = mAportacion

                    End If
                    ' In an "F" calculation, a concept not flagged IsFiniquito is zeroed and its
                    ' capture flag is cleared, so all three captured values are lost for this run.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mAportacion = 0
                        mCONCEPTOS("42").Cap1 = mAportacion
                        mCONCEPTOS("42").Cap2 = mAportacion
                        mCONCEPTOS("42").Cap3 = mAportacion
                        mCONCEPTOS("42").Total = mAportacion
                        mCONCEPTOS("42").Capturado = False

                    End If
                    .Item("42").Exento = mAportacion
                Else

                    ' The department and position lists are comma-delimited strings. Wrapping the
                    ' key in commas matches whole entries only, so each list needs a leading and a
                    ' trailing comma for its first and last entries to match. A match exits before
                    ' 42, EX42, PSGR and the concept 13 adjustment are updated, so they keep their
                    ' existing values.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function


                    mDiasBase = .Item("DVIG").Total + mDVAC + .Item("SEPD").Total + .Item("DPEND").Total
                    '-2021.02.03
                    '-Se cambia por petición de nomina

                    mDiasSinFondo = mDVAC + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    mDiasPermiso = .Item("DAUS").Total - .Item("DIASO").Total

                    ' The base days are DVIG + DVAC + DIASC + DPEND + SEPD minus (DAUS − DIASO).
                    ' Example: DVIG 15 with the others 0, DAUS 2 and DIASO 1 gives 15 − 1 = 14.
                    mDiasBase = (.Item("DVIG").Total + mDiasSinFondo) - mDiasPermiso


                    ' A negative day count, which occurs when DAUS − DIASO exceeds the other days,
                    ' is clamped to zero so the contribution cannot go negative.
                    If mDiasBase <= 0 Then mDiasBase = 0

                    ' Only the first character of the trimmed TipoTrabajador matters. "S" selects
                    ' FondoAhorroSp, and anything else, including an empty type, selects
                    ' FondoAhorroCp.
                    mPorcentaje = If(Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S", gPARAMS02.FondoAhorroSp, gPARAMS02.FondoAhorroCp)

                    ' Example: a SueldoDiario of 400, 14 days and a percentage of 0.13 give 728.
                    ' Cap1 keeps the day count, while Total is later replaced by the capped
                    ' amount.
                    mAportacion = mTRABAJADOR.SueldoDiario * mDiasBase * mPorcentaje

                    .Item("42").Cap1 = mDiasBase
                    .Item("42").Total = mAportacion

                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mAportacion = 0
                        mCONCEPTOS("42").Cap1 = mAportacion
                        mCONCEPTOS("42").Cap2 = mAportacion
                        mCONCEPTOS("42").Cap3 = mAportacion
                        mCONCEPTOS("42").Total = mAportacion
                        mCONCEPTOS("42").Capturado = False

                    End If

                    ' Total was stored before this cap, but it is reassigned after this block, so
                    ' the final Total is the capped amount. For example, 2000 against a cap of
                    ' 1950 becomes 1950.
                    If mAportacion > mAportacion_Real Then
                        mAportacion = mAportacion_Real
                    End If
                    ' Exento is the smaller of the contribution and the remaining exempt limit. A
                    ' contribution of 1950 against a limit of 1900 gives 1900 exempt and leaves 50
                    ' for PSGR.
                    If mAportacion > mExento_Real Then
                        .Item("42").Exento = mExento_Real
                    Else
                        .Item("42").Exento = mAportacion
                    End If
                End If
                .Item("42").Total = mAportacion
                .Item("EX42").Total = .Item("42").Exento

                .Item("PSGR").Total = 0
                ' PSGR is the taxable part, Total minus EX42, and it is set fresh here rather than
                ' accumulated.
                .Item("PSGR").Total = .Item("42").Total - .Item("EX42").Total

                ' For TipoNomina 6, the contribution and its exempt part are zeroed at this point.
                ' PSGR was computed earlier and keeps its value.
                If mPERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If


                ' For company "001", a worker with COMP_EJECUTIVA set in gdtDATOsEXTRAS has the
                ' contribution subtracted from concept 13. Concept 13 must therefore already hold
                ' its amount when this runs.
                If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                    ' Single quotes in the worker key are doubled so the DataTable.Select filter
                    ' string stays well formed. Only the first matching row is read.
                    Dim dtEXTRAS() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim mCE As Boolean = False
                    ' A DBNull field or no matching row leaves mCE False; otherwise the field
                    ' value is converted to Boolean by the assignment.
                    If dtEXTRAS.Length > 0 Then mCE = IIf(IsDBNull(dtEXTRAS(0)("COMP_EJECUTIVA")) = False, dtEXTRAS(0)("COMP_EJECUTIVA"), False)
                    If mCE = True Then

                        ' The subtraction happens only when concept 13 is positive. Its Exento is
                        ' reset to 0, so all of the reduced 13 becomes Gravado.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total -= .Item("42").Total
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 42A only from the first nonzero captured value; when 42A is not captured, the existing
    ''' Total stays. Exento and Gravado are both set to zero, whatever the Total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If

                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
#End Region

#Region "43_ValesGasolina"
    ''' <summary>
    ''' This method takes only three parameters, unlike the others. A captured Cap1 replaces the
    ''' Total of concept 43, the result is added into PGR1, and all of it is Gravado. Concept 43 is
    ''' also written by p_43_LiquidacionFondoAhorroTrabajador, so its final Total depends on which
    ''' of the two runs last.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "44_DevolucionFondoAhorroTrabajador"
    ''' <summary>
    ''' A capture uses the first nonzero Cap value and leaves Exento, Gravado and EX44 untouched.
    ''' The uncaptured path copies the Saldo of balance 54 into Total, marks all of it exempt, and
    ''' adds it to EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44")

                If .Capturado Then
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
                    ' When mSALDOS yields Nothing for "54", concept 44 is left as it was.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS("EX44").Total += .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region

#Region "44A_DevolucionFondoAhorroEmpresa"
    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador, reading balance 54A and adding into the same
    ''' EX44. EX44 is only ever added to, so when both methods take the balance path it holds the
    ''' sum of both refunds plus any earlier content.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("44A")

                If .Capturado Then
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
                    ' When mSALDOS yields Nothing for "54A", concept 44A is left as it was.
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS("EX44").Total += .Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

#End Region

#Region "45_LiquidacionFondoAhorroTrabajador"
    ''' <summary>
    ''' Writes a settlement amount into concept 43. Captured values are used in the order Cap1,
    ''' Cap2, Cap3; otherwise the amount is the AcumuladoAnual of 54 minus half of the Total of 71.
    ''' Example: 6000 accumulated and a 71 of 1000 give 6000 − 500 = 5500. Exento and Gravado are
    ''' not set here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")

                If .Capturado Then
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region

#Region "45A_LiquidacionFondoAhorroEmpresa"
    ''' <summary>
    ''' Captured values win in the order Cap1, Cap2, Cap3, and a capture with all three zero sets
    ''' Total to 0. Computed example: a 54A AcumuladoAnual of 3000 and a 71 Total of 800 give 3000 −
    ''' 400 = 2600. Exento and Gravado of 43A are not set here.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")

                If .Capturado Then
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
                    ' This uses the same formula as the worker settlement, but from concept 54A,
                    ' and writes it to concept 43A.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
