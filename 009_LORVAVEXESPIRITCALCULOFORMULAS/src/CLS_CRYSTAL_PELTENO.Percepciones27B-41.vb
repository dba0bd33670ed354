' Computes payroll earnings for one worker and period by writing into a shared concepts collection
' keyed by code strings. Each method reads one concept's captured values (Cap1 to Cap3), sets its
' Total and splits it into Exento and Gravado. Most methods also add an amount to the running
' accumulator concepts PGR1 or PGR2 with +=, so each method must run once per calculation after
' those accumulators are initialised. The year-end and profit-sharing items limit their exempt
' part with daily UMA or minimum-wage values from gPARAMS02 and record it in EX30 or EX31. The
' methods return nothing; every result lives in the collection, and any exception is only shown in
' a message box, which can leave it partly updated.
Imports LORVAVEX.ESPIRIT

Imports LORVAVEX.ESPIRIT.COMM
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_REPORTES
Imports LORVAVEX.ESPIRIT.MOD_SQL

Partial Public Class CLS_CRYSTAL_PELTENO

    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    '27B AYUDA DE GASOLINA (GRAVABLE)'
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' When 27B is not captured its Total is not reset, so whatever Total the collection
        ' already holds is what gets added to PGR1 and marked fully taxable.
        Try
            With mCONCEPTOS

                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                'GRAVADAS
                .Item("PGR1").Total += .Item("27B").Total

                'EXENTAS

                'GRAVABLES
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)

        End Try
    End Function

    '27D AYUDA DE TRANSPORTE (GRAVABLE)'
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Unlike 27B, the Total is zeroed first, so an uncaptured concept contributes 0 to
                ' PGR1 instead of a leftover value.
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                'GRAVADAS
                .Item("PGR1").Total += .Item("27D").Total

                'EXENTAS

                'GRAVABLES
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)

        End Try
    End Function

    '27E UTILES ESCOLARES (GRAVABLE)'
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Same pattern as 27D: reset, take Cap1 only when captured, add all of it to PGR1
                ' and mark it fully taxable.
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                'GRAVADAS
                .Item("PGR1").Total += .Item("27E").Total

                'EXENTAS

                'GRAVABLES
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)

        End Try

    End Function

    '28 AYUDA DE DEFUNCION (GRAVABLE)'
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Same reset-then-capture pattern, with the whole amount taxable and accumulated
                ' into PGR1.
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                'GRAVADAS
                .Item("PGR1").Total += .Item("28").Total

                'EXENTAS

                'GRAVABLES
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)

        End Try
    End Function

    '29 BONOS
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' This bonus feeds PGR2 rather than PGR1; the other simple items in this file feed
                ' PGR1.
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                'GRAVADAS
                .Item("PGR2").Total += .Item("29").Total

                'EXENTAS

                'GRAVABLES
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)

        End Try
    End Function

    '29B BONO DE PRODUCTIVIDAD
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Same pattern as the other simple items, accumulated into PGR1 and fully taxable.
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                'GRAVADAS
                .Item("PGR1").Total += .Item("29B").Total

                'EXENTAS

                'GRAVABLES
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)

        End Try
    End Function

    '29 OTRAS PERCEPCIONES
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Writes the same concept "29" as p_29_BONO_ but ignores Capturado and takes the
                ' first nonzero of Cap1, Cap2, Cap3. If all three are zero the existing Total is
                ' kept. Running both methods would add concept 29 to PGR2 and again to PGR1.
                If .Item("29").Cap1 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                'GRAVADAS
                .Item("PGR1").Total += .Item("29").Total

                'EXENTAS

                'GRAVABLES
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)

        End Try
    End Function

    '30 AGUINALDO
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Cap1 is read as a number of days multiplied by the daily salary, while Cap2 is
                ' taken as a direct amount. For example, Cap1 = 15 with SueldoDiario 400 gives
                ' 6000.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When not captured, Cap1 is still used as days, so a concept with Cap1 = 0
                    ' yields a Total of 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' The yearly exempt limit is 30 daily UMA or 30 daily minimum wages, chosen per
                ' concept by Exento_UMA. IIf evaluates both branches before choosing.
                Dim _EXENTO As Double = _
                IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30,
                                            gPARAMS02.SalarioMinimoDf * 30)

                ' The limit and the amount already exempted this year (EX30 in the annual
                ' collection) are compared by their string forms. When they print identically the
                ' remaining limit is set to zero directly; otherwise the accumulated amount is
                ' subtracted.
                If CStr(_EXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    _EXENTO = 0

                Else
                    _EXENTO -= mANUALES.Item("EX30").AcumuladoAnual

                End If

                ' Floors the remaining limit at zero once the annual accumulated exemption exceeds
                ' the limit.
                _EXENTO = IIf(_EXENTO <= 0, 0, _EXENTO)

                ' Example: UMA 100 gives a limit of 3000; with 1000 already exempted, 2000
                ' remains. A Total of 5000 then gives EX30 = 2000, Gravado = 3000, and adds 3000
                ' to PGR2.
                If .Item("30").Total > _EXENTO Then

                    .Item("EX30").Total = _EXENTO
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = _EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Here the whole Total fits under the remaining limit, so it is all exempt and
                    ' the PGR2 addition is zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Year-end bonus variant driven by nomina days. A captured Cap1 is taken as an amount.
    ''' Otherwise a daily factor comes from the integration table and is applied to worked days and
    ''' salary. Only the exempt part is recorded in EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' The 30-day exempt limit here is reduced by what EX30 has already exempted this
                ' year, floored at zero, and nothing is added to PGR2.
                Dim _EXENTO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30 - mANUALES.Item("EX30").AcumuladoAnual
                If _EXENTO < 0 Then _EXENTO = 0


                Dim __ANTIGUEDAD As Integer
                Dim __DAGUINALDO As Double
                Dim _DIAS_MES As Integer

                ' The number of days in the period's starting month is needed only for the
                ' 31st-day test below.
                _DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                If .Item("30").Capturado Then
                    ' In this variant a captured Cap1 is the bonus amount itself, not a number of
                    ' days as in p_30_AGUINALDO_.
                    .Item("30").Total = .Item("30").Cap1

                    ' When the remaining limit exceeds the Total, everything is exempt; otherwise
                    ' the limit is exempt and the rest taxable. The equal case gives the same
                    ' split either way.
                    If _EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = _EXENTO
                        .Item("30").Gravado = .Item("30").Total - _EXENTO
                    End If

                    .Item("EX30").Total = .Item("30").Exento

                Else
                    Dim _DIAS_TRABAJADOS_PARA_AGUINALDO As Integer = 0

                    ' Adds one day when all of these hold: a 31-day month, a period category
                    ' starting with "Q", the period closes the month, the worker type starts with
                    ' "C", and the PagoConfianza parameter is on.
                    If _DIAS_MES = 31 And
                       Mid(mPERIODO.Categoria, 1, 1) = "Q" And
                       mPERIODO.IsMesFin And
                       Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And
                       gPARAMS02.PagoConfianza Then

                        _DIAS_TRABAJADOS_PARA_AGUINALDO = 1
                    End If

                    'antiguedad del trabajador
                    __ANTIGUEDAD = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    'factores de integracion
                    Dim _dr() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & Replace(mTRABAJADOR.TipoTrabajador.Trim, "'", "''") &
                                                                     "' AND antiguedad = '" & __ANTIGUEDAD & "'")

                    ' With no matching row the factor stays 0, and the computed Total becomes 0.
                    If _dr.Length > 0 Then
                        ' Turns yearly bonus days into a per-day-worked factor. CInt rounds the
                        ' table value before the division.
                        __DAGUINALDO = CInt(_dr(0)("dias_aguinaldo")) / 365
                    End If

                    ' Cap1 is overwritten with the derived factor, so after this call it no longer
                    ' holds a captured value.
                    .Item("30").Cap1 = __DAGUINALDO
                    ' Example: 15 bonus days gives a factor of about 0.041096. With DNOM 15, DPEND
                    ' 0 and the extra day, 16 days at a salary of 500 give about 328.77.
                    .Item("30").Total = __DAGUINALDO * (.Item("DNOM").Total + .Item("DPEND").Total + _DIAS_TRABAJADOS_PARA_AGUINALDO) * mTRABAJADOR.SueldoDiario

                    If _EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = _EXENTO
                        .Item("30").Gravado = .Item("30").Total - _EXENTO
                    End If

                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)

        End Try
    End Function


    '31 REPARTO PTU
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' Takes the first nonzero of Cap1, Cap2, Cap3 when captured. When not captured,
                ' the Total already in the collection is used.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                Dim mEXENTO As Double

                ' The exempt limit is 15 daily UMA or minimum wages, chosen by Exento_UMA. Unlike
                ' the year-end bonus, it is not reduced by any annual accumulated amount.
                mEXENTO = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: minimum wage 250 gives a limit of 3750. A Total of 5000 gives EX31 =
                ' 3750, Gravado = 1250, and adds 1250 to PGR2.
                If .Item("31").Total > mEXENTO Then

                    .Item("EX31").Total = mEXENTO
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else

                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)

        End Try
    End Function
    '31 GRATIFICACION ESPECIAL
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' As with 27B, Total is not reset when the concept is not captured.
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                'GRAVADAS
                .Item("PGR1").Total += .Item("31A").Total

                'EXENTAS

                'GRAVABLES
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Retirement bonus: a captured amount from Cap1, or else Cap2. The whole amount is accumulated
    ''' into PGR2 and is fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                'GRAVADAS
                .Item("PGR2").Total += .Item("32B").Total

                'EXENTAS

                'GRAVABLES
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Punctuality bonus: a captured amount, or an amount derived from gPARAMS02 and day counts.
    ''' The derived amount is capped at one daily base per nomina day. It is fully taxable and is
    ''' not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                Dim _TIEMPO_DOBLE As Double = gPARAMS02.SalarioMinimoDf
                Dim _TIEMPO_TRIPLE As Double = gPARAMS02.SalarioMinimoDf

                ' Both variables receive the same daily base: UMA when the concept's AplicaUma is
                ' "SI", otherwise the minimum wage.
                _TIEMPO_DOBLE = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                _TIEMPO_TRIPLE = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim _DIAS As Double = .Item("DNOM").Total
                ' The cap on a derived bonus: for example, a base of 250 over 15 DNOM days gives
                ' 3750.
                Dim _EXENTO_CP As Double = _TIEMPO_DOBLE * _DIAS

                With .Item("40")
                    ' Captured amounts bypass the cap applied further down.
                    If .Capturado Then
                        If .Cap1 Then
                            .Total = .Cap1
                        ElseIf .Cap2 Then
                            .Total = .Cap2
                        ElseIf .Cap3 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Category "C" uses the Cp rate (base times rate times days) or else the
                        ' fixed Cc amount. Other categories use the Sp rate or else Sc prorated
                        ' over 15 days. Days are DVIG minus DAUS.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = _TIEMPO_DOBLE * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                ' Example: base 250, Sp 0.1, DVIG 15, DAUS 1 gives 250 × 0.1 × 14
                                ' = 350, which stays under a 3750 cap.
                                .Total = _TIEMPO_DOBLE * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                ' If no parameter in the chosen branch is positive, Total keeps
                                ' its previous value before the cap test.
                                .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        If .Total >= _EXENTO_CP Then
                            .Total = _EXENTO_CP
                        End If
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Fixed punctuality amounts assigned by company, branch and position-code prefix. They are
    ''' added to PGR1 and are fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' Inside this With, the leading dot refers to the worker, which is why the concept
                ' items are reached through mCONCEPTOS explicitly.
                With mTRABAJADOR

                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' Absences are counted as DAUS minus DIAST, floored at zero.
                        Dim _FALTAS As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        _FALTAS = IIf(_FALTAS < 0, 0, _FALTAS)

                        ' The checks run in order and later matches overwrite earlier ones. A
                        ' position matching none of them keeps its previous Total.
                        If .ClaveCompania.Trim = "001" And
                           Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If

                        If .ClaveCompania.Trim = "001" And
                           Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        '-Premio Puntualidad - gruero y ayudante de taller, 200 pesos.

                        If .ClaveCompania.Trim = "001" And
                           Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If

                        ' Any absence removes the bonus for the company "001" positions above.
                        If .ClaveCompania.Trim = "001" And
                           (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or
                            Mid(.ClavePuesto.Trim, 1, 2) = "32" Or
                            Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If _FALTAS > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If

                        ' The branch "012" amount of company "005" is not reduced by absences.
                        If .ClaveCompania.Trim = "005" And
                           .ClaveSucursal.Trim = "012" And
                           Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If

                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("40B").Total

                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus following the same scheme as p_40_PremioPuntualidad, with its own parameter
    ''' set. It is capped at the daily base times DNOM days and is not added to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                Dim _TIEMPO_DOBLE As Double = gPARAMS02.SalarioMinimoDf
                Dim _TIEMPO_TRIPLE As Double = gPARAMS02.SalarioMinimoDf

                ' Same daily base choice as for concept 40, here driven by concept 41's AplicaUma.
                _TIEMPO_DOBLE = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                _TIEMPO_TRIPLE = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim _DIAS As Double = .Item("DNOM").Total
                Dim _EXENTO_CP As Double = _TIEMPO_DOBLE * _DIAS

                With .Item("41")
                    If .Capturado Then
                        If .Cap1 Then
                            .Total = .Cap1
                        ElseIf .Cap2 Then
                            .Total = .Cap2
                        ElseIf .Cap3 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        ' For category "C", the per-day Cp rate takes precedence over the fixed Cc
                        ' amount.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = _TIEMPO_DOBLE * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If
                        Else
                            ' For other categories the order is the reverse of concept 40: the
                            ' 15-day prorated Sc amount is tried before the Sp rate.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = _TIEMPO_DOBLE * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If
                        End If

                        ' Only derived amounts are capped. When Total equals the cap it is simply
                        ' set to the same value.
                        If .Total >= _EXENTO_CP Then
                            .Total = _EXENTO_CP
                        End If
                    End If

                    ' The whole attendance bonus is treated as taxable.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try
    End Function


#End Region

End Class
