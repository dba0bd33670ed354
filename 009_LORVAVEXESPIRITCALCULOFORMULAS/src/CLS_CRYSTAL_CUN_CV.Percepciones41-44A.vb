' Computes payroll concepts 41 through 44A for one worker in one period, with each function
' reading and writing entries of the shared mCONCEPTOS collection keyed by concept code. Most
' functions follow one pattern: when the concept is marked Capturado, a value from its Cap1..Cap3
' fields is used as the amount; otherwise the amount is derived from day counters such as DVIG,
' DAUS, DNOM and DIASO, from global parameters in gPARAMS02, or from balances in mSALDOS, and is
' then split into Exento and Gravado. Several functions also feed running totals (PGR1, PSGR,
' EX42, EX44) or copy their amount into another concept (53E, 40B, 13), so the results depend on
' those entries being present and on the order in which the functions run. Errors are caught per
' function and shown in a message box with the function name, and whatever was already written to
' the collection stays there.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports LORVAVEX.ESPIRIT.CALCULO.BUSINESS
Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Works out the attendance bonus of concept 41. A captured amount is used as given; otherwise
    ''' the bonus comes from gPARAMS02 rates chosen by the worker's CategoriaFactor, and only that
    ''' computed bonus is capped at D_UMA times the DNOM day count. The whole amount is taxable, and
    ''' unlike the other bonuses in this file, nothing is added to PGR1.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            ' The daily base is the UMA when concept 41 has AplicaUma set to "SI", and the minimum
            ' wage otherwise; any other text, including lowercase "si", picks the minimum wage.
            Dim D_UMA As Double = IIf(mCONCEPTOS.item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SMDF As Double = IIf(mCONCEPTOS.item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DNOM = mCONCEPTOS.item("DNOM").Total

            ' Cap for the computed bonus; with a base of 100 and DNOM 15, the bonus cannot exceed
            ' 1500.
            Dim AP_MAX = D_UMA * DNOM
            With mCONCEPTOS.item("41")
                If .Capturado Then
                    ' Each capture field is a number used as a condition, so the first non-zero of
                    ' Cap1, Cap2 and Cap3 becomes the total; for example, Cap1 0 and Cap2 250 give
                    ' 250, and all zeros give 0.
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
                    ' Category "C" pays a multiple of the daily base per attended day (DVIG minus
                    ' DAUS) when PremioAsistenciaCp is positive, and otherwise the flat
                    ' PremioAsistenciaCc; if neither parameter is positive, Total keeps the value
                    ' it already had.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            ' Example: base 100, PremioAsistenciaCp 0.1, DVIG 15 and DAUS 1 give
                            ' 100 × 0.1 × 14 = 140.
                            .Total = D_UMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.item("DVIG").Total - mCONCEPTOS.item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' Other categories prefer PremioAsistenciaSc, divided by 15 and multiplied
                        ' by attended days, so Sc 300 with DVIG 15 and DAUS 0 gives 300. Otherwise
                        ' PremioAsistenciaSp works like the category C rate, and with neither set,
                        ' Total is left as it was.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.item("DVIG").Total - mCONCEPTOS.item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = D_UMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.item("DVIG").Total - mCONCEPTOS.item("DAUS").Total)
                        End If
                    End If
                    ' A bonus equal to or above the cap is clamped, so a flat PremioAsistenciaCc
                    ' larger than AP_MAX is reduced too; with DNOM zero, any positive computed
                    ' bonus becomes 0.
                    If .Total >= AP_MAX Then
                        .Total = AP_MAX
                    End If
                End If
                ' The whole amount is taxable, for both captured and computed totals.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Attendance bonus 41A: takes Cap2, or Cap1 when Cap2 is zero, and adds a fixed amount by
    ''' position code for company "012" in month-end periods. The result is copied into 53E and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' When 41A is not captured, Total is whatever was loaded for it, and the
                        ' position add-ons below still apply to that value.
                        If mCONCEPTOS.item("41A").Capturado Then
                            If mCONCEPTOS.item("41A").Cap2 Then
                                mCONCEPTOS.item("41A").Total = mCONCEPTOS.item("41A").Cap2
                            Else
                                mCONCEPTOS.item("41A").Total = mCONCEPTOS.item("41A").Cap1
                            End If
                        End If


                        ' The add-ons are applied on top of a captured amount as well;
                        ' ClaveCompania is trimmed before the comparison.
                        If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then

                            ' Mid is 1-based, so this reads characters 5 to 7 of the trimmed
                            ' position key; "ABCD610X" yields "610" and gets 150. The three code
                            ' groups do not overlap, so at most one add-on applies, and a key
                            ' shorter than five characters matches none.
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                                mCONCEPTOS.item("41A").Total += 100
                            End If

                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                                mCONCEPTOS.item("41A").Total += 150
                            End If

                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" _
                                Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" _
                                Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then

                                mCONCEPTOS.item("41A").Total += 80
                            End If
                        End If


                        ' 53E is overwritten with the final 41A amount, while PGR1 below is
                        ' incremented, so calling this twice adds 41A to PGR1 twice.
                        mCONCEPTOS.item("53E").Total = mCONCEPTOS.item("41A").Total

                        mCONCEPTOS.item("PGR1").Total += mCONCEPTOS.item("41A").Total


                        mCONCEPTOS.item("41A").Exento = 0
                        mCONCEPTOS.item("41A").Gravado = mCONCEPTOS.item("41A").Total - mCONCEPTOS.item("41A").Exento
                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Perfect-attendance bonus 41B: the captured Cap1, or for company "005" at branch "005" the
    ''' Cap1 of concept 40B; in every other case Total stays as loaded. It is fully taxable and is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.item("41B").Capturado Then
                        mCONCEPTOS.item("41B").Total = mCONCEPTOS.item("41B").Cap1
                    Else
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            ' This reads the captured field of 40B, not its Total, so a 40B total
                            ' written by p_41C_PREMIO_ASISTENCIA_CC_ is not picked up here.
                            mCONCEPTOS.item("41B").Total = mCONCEPTOS.item("40B").Cap1 'SE MANDA A LLAMAR LA MISMA
                        End If
                    End If

                    mCONCEPTOS.item("41B").Exento = 0
                    mCONCEPTOS.item("41B").Gravado = mCONCEPTOS.item("41B").Total - mCONCEPTOS.item("41B").Exento
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus 41C, paid in days of salary. Whenever one of its two rules applies, the
    ''' amount is copied into concept 40B; in all cases 41C is then added to PGR1 and made fully
    ''' taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.item("41C").Capturado Then
                        ' Cap1 is a day count here: Cap1 2 with SueldoDiario 400 gives 800.
                        ' .SueldoDiario belongs to mTRABAJADOR, the innermost With.
                        mCONCEPTOS.item("41C").Total = mCONCEPTOS.item("41C").Cap1 * .SueldoDiario
                        mCONCEPTOS.item("40B").Total = mCONCEPTOS.item("41C").Total
                        mCONCEPTOS.item("40B").Exento = 0
                        mCONCEPTOS.item("40B").Gravado = mCONCEPTOS.item("40B").Total - mCONCEPTOS.item("40B").Exento

                    ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" _
                        And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") _
                        And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then 'PINTURA Y PLOMERIA

                        ' This branch is reached only for company "002", CategoriaFactor "S"
                        ' (compared without trimming), worker type SNA or SPA, and department 304
                        ' or 1022; the bonus starts at one day of salary.
                        mCONCEPTOS.item("41C").Total = .SueldoDiario

                        ' Not applies to the whole comparison, so the bonus is lost when DAUS
                        ' differs from DIASO or DIASR is non-zero; DAUS 2, DIASO 2 and DIASR 0
                        ' keep it.
                        If Not mCONCEPTOS.item("DAUS").Total - mCONCEPTOS.item("DIASO").Total = 0 Or Not mCONCEPTOS.item("DIASR").Total = 0 Then
                            mCONCEPTOS.item("41C").Total = 0
                        End If

                        ' 40B receives the same amount, including zero, so any earlier 40B total
                        ' is replaced.
                        mCONCEPTOS.item("40B").Total = mCONCEPTOS.item("41C").Total
                        mCONCEPTOS.item("40B").Exento = 0
                        mCONCEPTOS.item("40B").Gravado = mCONCEPTOS.item("40B").Total - mCONCEPTOS.item("40B").Exento

                    End If

                    ' This runs even when neither rule applied, adding whatever 41C already held.
                    mCONCEPTOS.item("PGR1").Total += mCONCEPTOS.item("41C").Total
                    mCONCEPTOS.item("41C").Exento = 0
                    mCONCEPTOS.item("41C").Gravado = mCONCEPTOS.item("41C").Total - mCONCEPTOS.item("41C").Exento

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus 41D: a captured Cap1 replaces the total, otherwise the loaded total is
    ''' kept; either way it is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If mCONCEPTOS.item("41D").Capturado Then
                    mCONCEPTOS.item("41D").Total = mCONCEPTOS.item("41D").Cap1
                End If

                mCONCEPTOS.item("PGR1").Total += mCONCEPTOS.item("41D").Total
                mCONCEPTOS.item("41D").Exento = 0
                mCONCEPTOS.item("41D").Gravado = mCONCEPTOS.item("41D").Total - mCONCEPTOS.item("41D").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sales productivity 41E follows the same steps as 41D: captured Cap1 or the loaded total,
    ''' added to PGR1, all taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If mCONCEPTOS.item("41E").Capturado Then
                    mCONCEPTOS.item("41E").Total = mCONCEPTOS.item("41E").Cap1
                End If

                mCONCEPTOS.item("PGR1").Total += mCONCEPTOS.item("41E").Total
                mCONCEPTOS.item("41E").Exento = 0
                mCONCEPTOS.item("41E").Gravado = mCONCEPTOS.item("41E").Total - mCONCEPTOS.item("41E").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund concept 42 for the period: the amount is captured or computed from salary and
    ''' paid days, then capped and split into an exempt part and a taxable part. The exempt part is
    ''' limited by a monthly allowance less what EX42 has already accumulated, and the taxable rest
    ''' is added to PSGR. MOD_CALCULO "F" handles settlements, payroll type 6 clears the concept,
    ''' and for company "001" executives the fund is subtracted from concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                  ByVal MOD_CALCULO As String) As Object
        Dim mDIAS_VACACIONES As Double = 0
        Dim DIAS_PAGO_FA As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' The cap base follows the concept's AplicaUma text, while the exemption
                        ' base on the next line follows its separate Exento_UMA flag, so the two
                        ' bases can differ.
                        Dim SMDF As Double = IIf(mCONCEPTOS.item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim MONTO_COM_EXENTA As Double = IIf(mCONCEPTOS.item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim DIAS_PERIODO_MEDIO As Double 'Dias de vacaciones del periodo normal
                        Dim MONTO_FONDO As Double

                        ' Vacation days of the period count toward both the cap and the paid days,
                        ' except under MOD_CALCULO "F", where they are dropped.
                        DIAS_PERIODO_MEDIO = .item("DVAC").Total

                        If MOD_CALCULO = "F" Then
                            DIAS_PERIODO_MEDIO = 0
                        End If

                        ' The cap is SMDF × 30 × 10 × 0.13 spread per day and multiplied by the
                        ' DNOM, vacation, SEPD, DPEND and DIASO days; SMDF 100 and 15 days give
                        ' 3900 / 30 × 15 = 1950.
                        Dim AH_MAX = (SMDF * 30 * 10 * 0.13) : AH_MAX = (AH_MAX / 30) * (.item("DNOM").Total + DIAS_PERIODO_MEDIO + .item("SEPD").Total + .item("DPEND").Total + .item("DIASO").Total)

                        ' The exempt allowance is the same formula on the exemption base, less the
                        ' EX42 amount already accumulated this month in mANUALES, floored at zero;
                        ' a base of 100 gives 3900, and 3000 already accumulated leaves 900.
                        Dim AH_EXENTO = (MONTO_COM_EXENTA * 30 * 10 * 0.13)

                        AH_EXENTO -= mANUALES.item("EX42").AcumuladoMensual

                        AH_EXENTO = IIf(AH_EXENTO <= 0, 0, AH_EXENTO)

                        Dim DIAS_PERIODO As Double = mPERIODO.Dias

                        If mCONCEPTOS.item("42").Capturado Then


                            ' Cap1 holds the captured amount and is tested as a number, so zero
                            ' means no fund; Cap2 and Cap3 are not used as amounts.
                            If mCONCEPTOS.item("42").Cap1 Then
                                mCONCEPTOS.item("42").Total = mCONCEPTOS.item("42").Cap1
                                MONTO_FONDO = mCONCEPTOS.item("42").Total
                            Else
                                MONTO_FONDO = 0
                                mCONCEPTOS.item("42").Total = MONTO_FONDO
                            End If

                            ' In a settlement run, a concept not flagged IsFiniquito is zeroed in
                            ' every capture field and unmarked as captured.
                            If MOD_CALCULO = "F" And mCONCEPTOS.item("42").IsFiniquito = 0 Then
                                MONTO_FONDO = 0
                                mCONCEPTOS.item("42").Cap1 = MONTO_FONDO
                                mCONCEPTOS.item("42").Cap2 = MONTO_FONDO
                                mCONCEPTOS.item("42").Cap3 = MONTO_FONDO
                                mCONCEPTOS.item("42").Total = MONTO_FONDO
                                mCONCEPTOS.item("42").Capturado = False
                            End If

                            ' A captured amount is fully exempt, without the AH_MAX cap or the
                            ' AH_EXENTO allowance.
                            .item("42").Exento = MONTO_FONDO

                        Else
                            ' Listed departments and positions get nothing: the function returns
                            ' before 42, EX42, PSGR and concept 13 are touched. Matching wraps the
                            ' key in commas, so each list needs a comma before and after every
                            ' entry, e.g. ",304,1022,".
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function
                            Dim DIAS_FONDO_AHORRO = .item("DVIG").Total + DIAS_PERIODO_MEDIO + .item("SEPD").Total + .item("DPEND").Total
                            Dim DIAS_CT = DIAS_PERIODO_MEDIO + .item("DIASC").Total + .item("DPEND").Total + .item("SEPD").Total
                            Dim DIAS_INHABILES = .item("DAUS").Total - .item("DIASO").Total

                            ' Paid days are DVIG plus vacation, DIASC, DPEND and SEPD, minus
                            ' absences not covered by DIASO, floored at zero; DVIG 15, DAUS 2 and
                            ' DIASO 1, with the rest zero, give 14.
                            DIAS_FONDO_AHORRO = .item("DVIG").Total + DIAS_CT - DIAS_INHABILES
                            If DIAS_FONDO_AHORRO <= 0 Then DIAS_FONDO_AHORRO = 0

                            Dim PORCENTAJE As Double
                            ' Worker types starting with "S" use FondoAhorroSp; all others use
                            ' FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PORCENTAJE = gPARAMS02.FondoAhorroSp
                            Else
                                PORCENTAJE = gPARAMS02.FondoAhorroCp
                            End If

                            ' Example: SueldoDiario 400, 14 days and a rate of 0.05 give 280.
                            MONTO_FONDO = (mTRABAJADOR.SueldoDiario * DIAS_FONDO_AHORRO) * PORCENTAJE

                            ' Cap1 records the day count rather than an amount, and Total is set
                            ' again after the cap below.
                            .item("42").Cap1 = DIAS_FONDO_AHORRO
                            .item("42").Total = MONTO_FONDO

                            ' This is the same settlement reset as for a capture; because it comes
                            ' before the cap, MONTO_FONDO stays zero and the exempt part becomes
                            ' zero.
                            If MOD_CALCULO = "F" And mCONCEPTOS.item("42").IsFiniquito = 0 Then
                                MONTO_FONDO = 0
                                mCONCEPTOS.item("42").Cap1 = MONTO_FONDO
                                mCONCEPTOS.item("42").Cap2 = MONTO_FONDO
                                mCONCEPTOS.item("42").Cap3 = MONTO_FONDO
                                mCONCEPTOS.item("42").Total = MONTO_FONDO
                                mCONCEPTOS.item("42").Capturado = False
                            End If

                            ' The cap is applied after Total was stored, so the assignment after
                            ' this block is what writes the capped amount back to Total.
                            If MONTO_FONDO > AH_MAX Then
                                MONTO_FONDO = AH_MAX
                            End If

                            ' The exempt part is the lesser of the fund and the remaining
                            ' allowance; a fund of 1950 with an allowance of 900 gives 900 exempt.
                            If MONTO_FONDO > AH_EXENTO Then
                                .item("42").Exento = AH_EXENTO
                            Else
                                .item("42").Exento = MONTO_FONDO
                            End If
                        End If

                        .item("42").Total = MONTO_FONDO
                        .item("EX42").Total = .item("42").Exento

                        ' Only the taxable part of 42 goes into PSGR, and it is added to the
                        ' existing PSGR total.
                        .item("PSGR").Total += (.item("42").Total - .item("EX42").Total)

                        ' Payroll type 6 clears 42 and EX42 after PSGR has already been
                        ' incremented, so PSGR keeps that taxable part.
                        If mPERIODO.TipoNomina = 6 Then 'LIQ
                            mCONCEPTOS.item("42").Total = 0
                            mCONCEPTOS.item("EX42").Total = 0
                            mCONCEPTOS.item("42").Exento = 0
                            mCONCEPTOS.item("42").Gravado = 0
                        End If

                        'ESTA POLITICA APLICA SOLO PARA LA COMPANIA 001
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                            Dim CHECKBY_EXTRAS() As DataRow
                            Dim es_ejecutiva = False
                            ' Single quotes in the worker key are doubled so the DataTable.Select
                            ' filter stays a valid string literal. Only the first matching row is
                            ' read, and a missing row or a DBNull value counts as not executive.
                            CHECKBY_EXTRAS = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            If CHECKBY_EXTRAS.Length > 0 Then
                                es_ejecutiva = IIf(Not IsDBNull(CHECKBY_EXTRAS(0)("COMP_EJECUTIVA")), CHECKBY_EXTRAS(0)("COMP_EJECUTIVA"), False)
                            End If

                            ' For executives with a positive concept 13, the fund is taken out of
                            ' 13 and what remains is all taxable; 13 at 5000 with a fund of 300
                            ' leaves 4700, and a fund larger than 13 makes it negative. After
                            ' payroll type 6 the fund is already zero, so nothing is subtracted.
                            If es_ejecutiva = True AndAlso (.item("13").Total > 0) Then
                                .item("13").Total -= .item("42").Total
                                .item("13").Exento = 0
                                .item("13").Gravado = .item("13").Total - .item("13").Exento
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund interest 42A: the first non-zero capture field when captured, the loaded total
    ''' otherwise; Exento and Gravado are both always set to zero.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.item("42A")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fuel vouchers concept 43: captured Cap1 or the loaded total, added to PGR1 and fully
    ''' taxable. The same key "43" is also written by p_43_LiquidacionFondoAhorroTrabajador, so
    ''' whichever of the two runs later decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If mCONCEPTOS.item("43").Capturado Then
                    mCONCEPTOS.item("43").Total = mCONCEPTOS.item("43").Cap1
                End If
                mCONCEPTOS.item("PGR1").Total += mCONCEPTOS.item("43").Total
                mCONCEPTOS.item("43").Exento = 0
                mCONCEPTOS.item("43").Gravado = mCONCEPTOS.item("43").Total - mCONCEPTOS.item("43").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund of the worker's savings balance as concept 44. A capture takes the first non-zero Cap
    ''' field and leaves Exento and Gravado untouched; otherwise the whole mSALDOS balance "54"
    ''' becomes the total, fully exempt, and is added to EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.item("44")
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

                    ' Without a balance "54" in mSALDOS, nothing is written and Total stays as
                    ' loaded.
                    If mSALDOS.item("54") IsNot Nothing Then

                        .Total = mSALDOS.item("54").Saldo
                        .Exento = .Total

                        .Gravado = 0

                        mCONCEPTOS.item("EX44").Total += .Total

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company savings refund 44A follows the same steps as concept 44 but reads the balance "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.item("44A")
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

                    If mSALDOS.item("54A") IsNot Nothing Then


                        .Total = mSALDOS.item("54A").Saldo
                        .Exento = .Total

                        .Gravado = 0

                        ' Both refunds add to EX44, so together they raise it by their sum;
                        ' balances of 2000 each add 4000.
                        mCONCEPTOS.item("EX44").Total += .Total

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Liquidation of the worker's savings as concept 43: the first non-zero capture field, or
    ''' otherwise the yearly accumulation of 54 less half of 71's total; Exento and Gravado are not
    ''' set.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.item("43")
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
                    ' Division binds before subtraction: AcumuladoAnual 10000 with 71 at 3000
                    ' gives 10000 - 1500 = 8500.
                    .Total = mCONCEPTOS.item("54").AcumuladoAnual - mCONCEPTOS.item("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Company savings liquidation 43A: a capture takes the first non-zero Cap field, and a capture
    ''' with all fields zero gives 0.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.item("43A")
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

                    ' Same formula as concept 43, but based on concept 54A. Exento and Gravado
                    ' are not touched here.
                    .Total = mCONCEPTOS.item("54A").AcumuladoAnual - mCONCEPTOS.item("71").Total / 2

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function




End Class 'FIN CLASE
