' Calculates individual payroll concepts held in a shared concept collection: fund contributions
' and their returns (42, 42A, 44, 44A), vouchers (45), the incapacity subsidy (46), adjustments
' (50, 890Z, 590Z), and the withholding family (51, 51A, 51B). Every method returns Nothing and
' works only by writing Total, Exento and Gravado on items of mCONCEPTOS, reading year-to-date
' figures from mANUALES and balances from mSALDOS. The earlier methods feed the later ones: p_42,
' p_45 and p_50 add into PSGR or PGR1, which d_51_ISPT_ and d_51_ISPT_Proyecta then use as their
' base, and p_44/p_44A read the 42 total, so the calculation order matters. Exceptions are not
' rethrown: each method shows a message box, and any concepts already written stay written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MinetraLogic.MinetraEnvironment
Imports System.Math
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.CALCULO.VARIABLES
Imports MinetraApp
Imports LORVAVEX.ESPIRIT.CALCULO.OPERACION
Partial Public Class CLS_VELNENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the fund contribution for concept 42 and mirrors it into 54 and 54A. A captured Cap1
    ''' is used as the total without the per-worker cap. Otherwise the total is computed and capped.
    ''' In both cases only the part below the remaining annual ceiling counts as exempt (EX42). The
    ''' non-exempt rest is added to PSGR, so this must run once per calculation and before
    ''' d_51_ISPT_.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        p_42_FONDO_AHORRO_ = Nothing

        Try

            With mPERIODO
                Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim objANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' AplicaUma chooses the daily base for the per-worker cap and Exento_UMA chooses
                ' the base for the annual ceiling, so the two caps can rest on different bases.
                Dim UMA_SMG As Double = CDbl(IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim SALARIOMINIMOMEXICO As Double = CDbl(IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                Dim TOPEEXENCION_ As Double
                Dim TOPEEXENCION_TRABAJADOR As Double

                ' With a daily base of 100: 100*30*10*0.13 = 3900, halved to 1950 as the
                ' per-period cap on the computed total.
                TOPEEXENCION_TRABAJADOR = UMA_SMG * 30 * 10 * 0.13
                TOPEEXENCION_TRABAJADOR /= 2
                TOPEEXENCION_ = SALARIOMINIMOMEXICO * 30 * 10 * 0.13
                ' The annual ceiling shrinks by the EX42 already accumulated, for example 3900 -
                ' 1000 = 2900. An accumulation above 3900 gives a negative value, which the next
                ' line clamps to 0 so that nothing more is exempt.
                TOPEEXENCION_ = TOPEEXENCION_ - objANUALES.Item("EX42").AcumuladoMensual
                TOPEEXENCION_ = IIf(TOPEEXENCION_ <= 0, 0, TOPEEXENCION_)

                Dim DIAS_ As Double
                DIAS_ = .Dias
                Dim DVIG_ As Double
                ' Paid days for this contribution are DVIG + DVAC + DPXP. DPEND is not included
                ' here, unlike in p_45 and d_51_ISPT_.
                DVIG_ = objCONCEPTOS.Item("DVIG").Total + objCONCEPTOS.Item("DVAC").Total + objCONCEPTOS.Item("DPXP").Total

                Dim TOTAL As Double

                If (objCONCEPTOS.Item("42").Capturado = True) Then
                    objCONCEPTOS.Item("42").Total = objCONCEPTOS.Item("42").Cap1
                    TOTAL = objCONCEPTOS.Item("42").Total
                    If (TOTAL > TOPEEXENCION_) Then
                        objCONCEPTOS.Item("42").Exento = TOPEEXENCION_
                    Else
                        objCONCEPTOS.Item("42").Exento = TOTAL
                    End If
                Else
                    Dim PORCENTAJE As Double
                    ' Only the exact trimmed codes SA and SB take the FondoAhorroSp rate. Every
                    ' other code takes FondoAhorroCp, which differs from p_45, where any code
                    ' starting with S matches.
                    If (objTRABAJADOR.TipoTrabajador.Trim() = "SA") Or (objTRABAJADOR.TipoTrabajador.Trim() = "SB") Then
                        PORCENTAJE = gPARAMS02.FondoAhorroSp
                    Else
                        PORCENTAJE = gPARAMS02.FondoAhorroCp
                    End If

                    Dim BONOS, BONOS_COMP As Double
                    ' The base is the daily wage times the paid days. For example, 500 * 15 * 0.13
                    ' = 975 before the bonus concepts are added.
                    TOTAL = (objTRABAJADOR.SueldoDiario * DVIG_ * PORCENTAJE)
                    ' A negative 05 total leaves BONOS at its default 0, so it never reduces the
                    ' contribution. Concept 14 is used whenever it is non-zero, including negative
                    ' values.
                    If (objCONCEPTOS.Item("05").Total >= 0) Then
                        BONOS = objCONCEPTOS.Item("05").Total * PORCENTAJE
                    End If
                    If (objCONCEPTOS.Item("14").Total <> 0) Then
                        BONOS_COMP = objCONCEPTOS.Item("14").Total * PORCENTAJE
                    End If
                    TOTAL = TOTAL + BONOS
                    TOTAL = TOTAL + BONOS_COMP


                    ' The computed total is capped at the per-worker cap first. The annual ceiling
                    ' below then limits only the exempt part, not the total.
                    If (TOTAL > TOPEEXENCION_TRABAJADOR) Then
                        TOTAL = TOPEEXENCION_TRABAJADOR
                    End If

                    If (TOTAL > TOPEEXENCION_) Then
                        objCONCEPTOS.Item("42").Exento = TOPEEXENCION_
                    Else
                        objCONCEPTOS.Item("42").Exento = TOTAL
                    End If
                End If

                ' 54A and 54 receive the same amount as 42. p_44 and p_44A read the stored
                ' balances under those keys, and both also add the current 42 total.
                objCONCEPTOS.Item("42").Total = TOTAL
                objCONCEPTOS.Item("54A").Total = TOTAL
                objCONCEPTOS.Item("54").Total = TOTAL
                objCONCEPTOS.Item("EX42").Total = objCONCEPTOS.Item("42").Exento
                With objCONCEPTOS.Item("PSGR")
                    ' Adds the taxable remainder (total minus exempt). PSGR is accumulated with +=
                    ' and is not reset here.
                    .Total += objCONCEPTOS.Item("42").Total - objCONCEPTOS.Item("EX42").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 42A is treated as fully exempt. When captured, Cap1 replaces the total. Otherwise
    ''' the existing Total is kept, and EX42A mirrors the exempt amount.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
               )
        p_42A_InteresesFondoAhorro = Nothing
        Try
            With mCONCEPTOS.Item("42A")
                If (.Capturado = True) Then
                    .Total = .Cap1
                End If
                .Exento = .Total
                .Gravado = 0
                mCONCEPTOS.Item("EX42A").Total = .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44 is always fully exempt. When captured, it takes the first non-zero of Cap1, Cap2
    ''' and Cap3, or 0 if all three are zero. When not captured, it is the stored 54 balance plus
    ''' this period's 42 total.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        p_44_DevolucionFondoAhorroTrabajador = Nothing
        Try
            With mCONCEPTOS.Item("44")
                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    ' EX44 is assigned here with =, while p_44A adds to it with +=, so this method
                    ' must run before p_44A or the 44A part is overwritten.
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a 54 balance entry, Total and Exento are not reset, so the 42 total
                    ' is added to whatever values they already held.
                    If (mSALDOS.Item("54") IsNot Nothing) Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_44 for concept 44A, using the 54A balance instead of 54. Its exempt amount is
    ''' added onto EX44 rather than replacing it, so EX44 ends up as the sum of both returns.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        p_44A_DevolucionFondoAhorroEmpresa = Nothing
        Try
            With mCONCEPTOS.Item("44A")
                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If (mSALDOS.Item("54A") IsNot Nothing) Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes vouchers (concept 45) for the period and the exempt share also written to 49 and
    ''' EX49. Unexcused absences found in gdtFALTAS are counted as paid days and as wage. The total
    ''' is capped per worker, and the exempt part is capped by the remaining annual ceiling. Nothing
    ''' is written when the total is not positive.
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        p_45_VALES_DESPENSA_ = Nothing
        Dim objTRABAJADOR As CLS_TRABAJADORc
        Try
            With mPERIODO
                objTRABAJADOR = mTRABAJADOR
                Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim objANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim TOPEEXENCION_EMPRESA2 As Double

                Dim DVIG_ As Double
                Dim _PORCENTAJE_ As Double
                Dim TOPEEXENCION_TRABAJADOR As Double
                Dim TOTAL_ As Double
                Dim PGR_ As Double
                Dim FALTAS_ As Integer = 0
                Dim fechaUltimoMov_ As Date

                Dim TOTALFALTAS As Double
                ' Absences are counted from the last movement date only when that date falls
                ' inside the period. Otherwise counting starts at the period's cut-off start date,
                ' and in both cases it ends at the cut-off end date.
                If (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                    fechaUltimoMov_ = mTRABAJADOR.FechaUltimoMov
                Else
                    fechaUltimoMov_ = .FechaCorteInicial
                End If

                ' Doubling single quotes keeps a key containing an apostrophe from breaking the
                ' DataTable.Select filter. Dates are compared as dd/MM/yyyy text, and only rows
                ' with tipo 'O' are counted.
                Dim FINDSIONI_ As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(fechaUltimoMov_, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                FALTAS_ = gdtFALTAS.Select(FINDSIONI_).Length()
                ' For example, 2 absences at a daily wage of 500 add 1000 to the wage base used
                ' for non-S workers, and also add 2 days to DVIG_.
                TOTALFALTAS = mTRABAJADOR.SueldoDiario * FALTAS_
                DVIG_ = objCONCEPTOS.Item("DVIG").Total + objCONCEPTOS.Item("DVAC").Total + objCONCEPTOS.Item("DPEND").Total + objCONCEPTOS.Item("DPXP").Total + FALTAS_

                Dim UMA_SMG As Double = CDbl(IIf(objCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim SALARIOMINIMOMEXICO As Double = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                ' With a daily base of 100, the per-worker cap is 100 * 15.2 = 1520 after
                ' rounding. For non-S workers this is replaced further down by a value based on
                ' days.
                TOPEEXENCION_TRABAJADOR = UMA_SMG * 15.2
                TOPEEXENCION_TRABAJADOR = Redondea(TOPEEXENCION_TRABAJADOR)
                TOPEEXENCION_EMPRESA2 = SALARIOMINIMOMEXICO * 30
                ' The ceiling is 30 times the daily base, less the EX49 already accumulated. It is
                ' clamped at 0 so that an exceeded ceiling leaves nothing exempt.
                TOPEEXENCION_EMPRESA2 = TOPEEXENCION_EMPRESA2 - objANUALES.Item("EX49").AcumuladoMensual
                TOPEEXENCION_EMPRESA2 = IIf(TOPEEXENCION_EMPRESA2 <= 0, 0, TOPEEXENCION_EMPRESA2)
                TOPEEXENCION_EMPRESA2 = Redondea(TOPEEXENCION_EMPRESA2)

                If (objCONCEPTOS.Item("45").Capturado = True) Then

                    ' A captured amount is used as is and is treated entirely as exempt. It skips
                    ' both caps.
                    TOTAL_ = objCONCEPTOS.Item("45").Cap1
                    TOTAL_ = Redondea(TOTAL_)

                    PGR_ = TOTAL_

                Else

                    ' Only the first character of the trimmed worker type is checked, so any code
                    ' starting with S uses the day-based rate.
                    If (Mid(objTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S") Then
                        _PORCENTAJE_ = gPARAMS02.ValesDespensaSc
                        TOTAL_ = _PORCENTAJE_ * DVIG_
                        TOTAL_ = Redondea(TOTAL_)
                    Else
                        _PORCENTAJE_ = gPARAMS02.ValesDespensaCp
                        TOTAL_ = (objCONCEPTOS.Item("01").Total + objCONCEPTOS.Item("05").Total + objCONCEPTOS.Item("20").Total + TOTALFALTAS) * _PORCENTAJE_
                        TOTAL_ = Redondea(TOTAL_)
                        ' For non-S workers, the cap is prorated by days. For example, with 15
                        ' days in the period and 15 paid days, 165 / 15 * 15 = 165.
                        TOPEEXENCION_TRABAJADOR = 165 / .Dias * DVIG_
                        TOPEEXENCION_TRABAJADOR = Redondea(TOPEEXENCION_TRABAJADOR)
                    End If

                    If (TOTAL_ > TOPEEXENCION_TRABAJADOR) Then
                        TOTAL_ = TOPEEXENCION_TRABAJADOR
                    End If

                    If (TOTAL_ > TOPEEXENCION_EMPRESA2) Then
                        PGR_ = TOPEEXENCION_EMPRESA2
                    Else
                        PGR_ = TOTAL_
                    End If
                End If

                ' A zero or negative total writes nothing, so 45, 49, EX49 and PSGR keep whatever
                ' values they had before.
                If (TOTAL_ > 0) Then
                    objCONCEPTOS.Item("45").Total = TOTAL_
                    objCONCEPTOS.Item("45").Exento = PGR_
                    objCONCEPTOS.Item("49").Total = PGR_
                    objCONCEPTOS.Item("49").Exento = PGR_
                    objCONCEPTOS.Item("EX49").Total = PGR_
                    With objCONCEPTOS.Item("PSGR")
                        ' Adds only the non-exempt part of 45 to PSGR. As in p_42, this
                        ' accumulates, so the method must run once per calculation.
                        .Total += objCONCEPTOS.Item("45").Total - objCONCEPTOS.Item("45").Exento
                    End With
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & objTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when Subsidio_Incap is non-zero. Cap1 is a number of days paid at 40% of the daily
    ''' wage (500 * 0.4 * 3 = 600). Cap2 is a number of days at the full wage. Cap3 is a direct
    ''' amount.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        p_46_SUBSIDIO_POR_INCAP_ = Nothing
        Try
            With mCONCEPTOS
                Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If (gPARAMS02.Subsidio_Incap <> 0) Then
                    If ((.Item("46").Cap1 <> 0)) Then
                        .Item("46").Total = objTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf (.Item("46").Cap2 <> 0) Then
                        .Item("46").Total = objTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf (.Item("46").Cap3 <> 0) Then
                        .Item("46").Total = .Item("46").Cap3
                    End If
                    ' Setting 1 makes the whole subsidy taxable and setting 2 makes it all exempt.
                    ' Any other non-zero value leaves Exento and Gravado unchanged, but still
                    ' copies Exento into EX46.
                    If (gPARAMS02.Subsidio_Incap = 1) Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If (gPARAMS02.Subsidio_Incap = 2) Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                    .Item("EX46").Total = .Item("46").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 takes the first non-zero capture. With no capture, its existing Total is kept.
    ''' That total is added to PGR1 and is entirely taxable, so this must run before the withholding
    ''' methods that read PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        p_50_AJUSTE_SUELDOS_NETOS_ = Nothing
        Try
            With mCONCEPTOS
                If ((.Item("50").Cap1 <> 0)) Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf (.Item("50").Cap2 <> 0) Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf (.Item("50").Cap3 <> 0) Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("50").Total
                End With
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 becomes the 890Z total. Otherwise the total is left unchanged.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        p_890Z_AJUSTE_ = Nothing
        Try
            With mCONCEPTOS
                If (.Item("890Z").Capturado = True) Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 becomes the 590Z total. Otherwise the total is left unchanged.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        d_590Z_AJUSTE_ = Nothing
        Try
            With mCONCEPTOS
                If (.Item("590Z").Capturado = True) Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B as the extra withholding caused by concepts 31, 31C and 04A that are flagged
    ''' with Reglamento 86. Each amount is spread to a monthly figure and added to the monthly wage.
    ''' The resulting increase in ISPT, as a share of that monthly figure, is then applied to the
    ''' whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        d_51x_REGLAMENTO_86_PTU_ = Nothing

        Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim iSueldoMensual As Double
        Dim iSueldoMensualCon_ As Double
        Dim iTotal_ As Double
        Dim rTotalMes_ As Double
        Dim iDiasMes_ As Integer

        Dim rTotal_VAC As Double
        Dim rTotal_VAC_31C As Double
        Dim rTotal_INTERESES As Double

        Dim objIMPUESTOS_SIN_PTU As New CLS_IMPUESTOS
        Dim objIMPUESTOS_CON_PTU As New CLS_IMPUESTOS
        Dim _objIMPUESTOS_SIN_VACACIONES As New CLS_IMPUESTOS

        Try
            With mPERIODO

                objCONCEPTOS = mCONCEPTOS

                ' The monthly wage uses the actual number of days in the period's starting month.
                ' For example, 500 * 30 = 15000 in a 30-day month. ISPT on this amount is the
                ' baseline for all three comparisons.
                iDiasMes_ = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                iSueldoMensual = mTRABAJADOR.SueldoDiario * iDiasMes_
                objIMPUESTOS_SIN_PTU.CalculoReglamento113SinSubsEmp_(iSueldoMensual)

                If (objCONCEPTOS.Item("31").Reglamento = 86) Then

                    ' For 31 only the taxable part (Total minus EX31) is used, while 31C and 04A
                    ' use their full totals.
                    iTotal_ = objCONCEPTOS.Item("31").Total - objCONCEPTOS.Item("EX31").Total
                    ' For example, 3650 / 365 * 30.4 = 304 per month. If ISPT rises by 60.8, the
                    ' rate is 0.2 and the result is 3650 * 0.2 = 730.
                    rTotalMes_ = iTotal_ / 365 * 30.4

                    iSueldoMensualCon_ = iSueldoMensual + rTotalMes_
                    objIMPUESTOS_CON_PTU.CalculoReglamento113SinSubsEmp_(iSueldoMensualCon_)
                    Dim rAumento_ As Double = objIMPUESTOS_CON_PTU.ISPT - objIMPUESTOS_SIN_PTU.ISPT
                    Dim rPorcentaje_ As Double
                    ' A zero monthly figure would divide by zero, so the result is set to 0
                    ' instead.
                    If rTotalMes_ <> 0 Then
                        rPorcentaje_ = rAumento_ / rTotalMes_
                        rTotal_VAC = iTotal_ * rPorcentaje_
                    Else
                        rTotal_VAC = 0
                    End If
                Else
                    rTotal_VAC = 0
                End If

                If (objCONCEPTOS.Item("31C").Reglamento = 86) Then

                    iTotal_ = objCONCEPTOS.Item("31C").Total
                    rTotalMes_ = iTotal_ / 365 * 30.4

                    iSueldoMensualCon_ = iSueldoMensual + rTotalMes_
                    ' The same CON_PTU object is recalculated from its own base each time, so each
                    ' concept is measured against the plain wage rather than on top of the
                    ' previous concepts.
                    objIMPUESTOS_CON_PTU.CalculoReglamento113SinSubsEmp_(iSueldoMensualCon_)
                    Dim rAumento_ As Double = objIMPUESTOS_CON_PTU.ISPT - objIMPUESTOS_SIN_PTU.ISPT
                    Dim rPorcentaje_ As Double
                    If rTotalMes_ <> 0 Then
                        rPorcentaje_ = rAumento_ / rTotalMes_
                        rTotal_VAC_31C = iTotal_ * rPorcentaje_
                    Else
                        rTotal_VAC_31C = 0
                    End If
                Else
                    rTotal_VAC_31C = 0
                End If

                If (objCONCEPTOS.Item("04A").Reglamento = 86) Then

                    iTotal_ = objCONCEPTOS.Item("04A").Total
                    rTotalMes_ = iTotal_ / 365 * 30.4

                    iSueldoMensualCon_ = iSueldoMensual + rTotalMes_
                    objIMPUESTOS_CON_PTU.CalculoReglamento113SinSubsEmp_(iSueldoMensualCon_)
                    Dim rAumento_ As Double = objIMPUESTOS_CON_PTU.ISPT - objIMPUESTOS_SIN_PTU.ISPT
                    Dim rPorcentaje_ As Double
                    If rTotalMes_ <> 0 Then
                        rPorcentaje_ = rAumento_ / rTotalMes_
                        rTotal_INTERESES = iTotal_ * rPorcentaje_
                    Else
                        rTotal_INTERESES = 0
                    End If
                Else
                    rTotal_INTERESES = 0
                End If

                ' 51B is overwritten, not accumulated, with the sum of the three parts. A concept
                ' that is not flagged contributes 0.
                objCONCEPTOS.Item("51B").Total = rTotal_VAC + rTotal_INTERESES + rTotal_VAC_31C

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates entirely to CalculaISRNominaSegunTabla. Any error it raises is shown in a message
    ''' box and not rethrown.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the period's gross ISR (IMP1) and credit (CRED) from tables. The net goes to 51
    ''' when positive and to 51A otherwise. In a month's first period the income is projected to a
    ''' month and prorated back by days; later periods use month-to-date figures minus what was
    ''' already withheld. A month-end adjustment and captured values for 51 and 51A can then
    ''' override the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        d_51_ISPT_ = Nothing
        Dim objTRABAJADOR As CLS_TRABAJADORc
        Try
            objTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim objPERIODO As CLS_PERIODO = mPERIODO
                Dim objANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim DVIG_ As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DPXP").Total

                Dim DVIG_ACU As Double = objANUALES.Item("DVIG").AcumuladoMensual
                Dim DPEND_ACU As Double = objANUALES.Item("DPEND").AcumuladoMensual
                Dim DVAC_ACU As Double = objANUALES.Item("DVAC").AcumuladoMensual
                Dim DPXP_ACU As Double = objANUALES.Item("DPXP").AcumuladoMensual
                Dim DIAS_MES_ As Double
                If (objPERIODO.IsMesInicio = True) Then
                    If (DVIG_ > 0) Then
                        ' Despite its name, DIAS_MES_ holds an income amount. Here it is projected
                        ' to a month: 7500 earned over 15 days becomes 7500 / 15 * 30.4166 ≈
                        ' 15208.3. Zero days gives 0 and avoids a division by zero.
                        DIAS_MES_ = ((.Item("PGR1").Total + .Item("PSGR").Total) / DVIG_ * 30.4166)
                    Else
                        DIAS_MES_ = 0
                    End If
                Else
                    ' In later periods the base is the month-to-date income: current plus
                    ' accumulated PGR1 and PSGR.
                    DIAS_MES_ = .Item("PGR1").Total + objANUALES.Item("PGR1").AcumuladoMensual + .Item("PSGR").Total + objANUALES.Item("PSGR").AcumuladoMensual
                End If
                ' A captured PGR1 replaces the base with a projection of PGR1 alone. PSGR is
                ' dropped, and the projection applies even outside the first period.
                If ((.Item("PGR1").Cap1 <> 0)) Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    DIAS_MES_ = IIf(DVIG_ > 0, .Item("PGR1").Total / DVIG_ * 30.4166, 0)
                ElseIf (.Item("PGR1").Cap2 <> 0) Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    DIAS_MES_ = IIf(DVIG_ > 0, .Item("PGR1").Total / DVIG_ * 30.4166, 0)
                ElseIf (.Item("PGR1").Cap3 <> 0) Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    DIAS_MES_ = IIf(DVIG_ > 0, .Item("PGR1").Total / DVIG_ * 30.4166, 0)
                End If
                Dim objTABLA As CLS_TABLAS_IMPUESTOS
                Dim objTABLA2 As CLS_TABLAS_IMPUESTOS
                objTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(DIAS_MES_)
                objTABLA2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(DIAS_MES_)
                Dim objTABLA3 As CLS_TABLAS_IMPUESTOS
                objTABLA3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(DIAS_MES_)
                Dim rBase_ As Double
                Dim rCuota_ As Double
                Dim rIEX_ As Double
                Dim rTOTALISPT_ As Double
                'Buscamos rango
                'Obtenemos la base
                rBase_ = objTABLA.LimiteInferior
                'Obtenemos la cuota fija
                rCuota_ = objTABLA.CuotaFija
                'Obtenemos la tasa del ISR 
                rIEX_ = objTABLA.Excedente / 100
                ' For example, with a base of 15208.3, a lower limit of 10000, a rate of 20% and a
                ' fixed fee of 1000: 5208.3 * 0.2 + 1000 ≈ 2041.66 for the month.
                rTOTALISPT_ = ((DIAS_MES_ - rBase_) * rIEX_) + rCuota_

                If (objPERIODO.IsMesInicio = True) Then
                    ' The monthly figure is scaled back to the period's days: 2041.66 / 30.4166 *
                    ' 15 ≈ 1006.85. In later periods, the amount already withheld this month is
                    ' subtracted instead.
                    .Item("IMP1").Total = (rTOTALISPT_ / 30.4166 * DVIG_)
                Else
                    .Item("IMP1").Total = (rTOTALISPT_ - objANUALES.Item("IMP1").AcumuladoMensual)
                End If

                Dim rCREDITOISPT_ As Double
                ' The credit is the fixed fee of the third table for the same base and follows the
                ' same first-period or month-to-date rule as IMP1.
                rCREDITOISPT_ = objTABLA3.CuotaFija
                If (objPERIODO.IsMesInicio = True) Then
                    .Item("CRED").Total = (rCREDITOISPT_ / 30.4166 * DVIG_)
                Else
                    .Item("CRED").Total = (rCREDITOISPT_ - objANUALES.Item("CRED").AcumuladoMensual)
                End If

                If ((.Item("CRED").Cap1 <> 0)) Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf (.Item("CRED").Cap2 <> 0) Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf (.Item("CRED").Cap3 <> 0) Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                Dim rTOTAL_ISR_ As Double
                rTOTAL_ISR_ = .Item("IMP1").Total - .Item("CRED").Total

                If (rTOTAL_ISR_ > 0) Then
                    .Item("51").Total = rTOTAL_ISR_
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = rTOTAL_ISR_
                End If

                ' The month-end adjustment runs only in the last period of a month that has
                ' positive PERC. Dias_Isr_ counts valid, SEPD, pending and vacation days for the
                ' current period plus the accumulated ones, less absences and the absolute value
                ' of incapacity days.
                If (objPERIODO.IsMesFin = True) And (.Item("PERC").Total > 0) Then

                    Dim DIAS As Integer = System.DateTime.DaysInMonth(Year(objPERIODO.FechaInicial), Month(objPERIODO.FechaInicial))
                    Dim Dias_Isr_ As Double = 0

                    Dias_Isr_ += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total

                    Dias_Isr_ = Dias_Isr_ - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                    Dias_Isr_ = Dias_Isr_ + (objANUALES.Item("DVIG").AcumuladoMensual + objANUALES.Item("SEPD").AcumuladoMensual + objANUALES.Item("DPEND").AcumuladoMensual + objANUALES.Item("DVAC").AcumuladoMensual)
                    Dias_Isr_ = Dias_Isr_ - (objANUALES.Item("DAUS").AcumuladoMensual + IIf(objANUALES.Item("DINCAP").AcumuladoMensual < 0, objANUALES.Item("DINCAP").AcumuladoMensual * -1, objANUALES.Item("DINCAP").AcumuladoMensual))

                    ' When a refund applies and IMP1 is negative, the magnitude of IMP1 goes to
                    ' 800. 51A becomes the credit prorated by counted days over the calendar days
                    ' of the month, negated.
                    If (objTRABAJADOR.Aplica_Dev_ISR = True) And (.Item("IMP1").Total < 0) Then

                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (.Item("CRED").Total / DIAS * Dias_Isr_) * -1

                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If

                    ElseIf (objTRABAJADOR.Aplica_Dev_ISR = False) And (.Item("IMP1").Total < 0) Then

                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0

                    End If
                End If

                ' A captured 51 takes the first non-zero of Cap1 to Cap3. If all three are zero,
                ' the last branch forces the total to 0 rather than keeping the computed value.
                If (.Item("51").Capturado = True) Then
                    If ((.Item("51").Cap1 <> 0)) Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf (.Item("51").Cap2 <> 0) Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf (.Item("51").Cap3 <> 0) Then
                        .Item("51").Total = .Item("51").Cap3
                    ElseIf (.Item("51").Cap1 = 0) Then
                        .Item("51").Total = .Item("51").Cap1
                    End If
                End If

                ' The same capture rule applies to 51A, independently of 51, so both can end up
                ' non-zero when both are captured.
                If (.Item("51A").Capturado = True) Then
                    If ((.Item("51A").Cap1 <> 0)) Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf (.Item("51A").Cap2 <> 0) Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf (.Item("51A").Cap3 <> 0) Then
                        .Item("51A").Total = .Item("51A").Cap3
                    ElseIf (.Item("51A").Cap1 = 0) Then
                        .Item("51A").Total = .Item("51A").Cap1
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & objTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's ISR across the periods remaining in the month. It taxes the projected
    ''' monthly income, subtracts what was already withheld, and splits the remainder evenly over
    ''' the remaining periods, including this one. Captured values replace the computed IMP1, CRED,
    ''' 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        d_51_ISPT_Proyecta = Nothing
        Dim objTRABAJADOR As CLS_TRABAJADORc
        Try
            objTRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim objPERIODO As CLS_PERIODO = mPERIODO
                Dim objANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' The count of remaining periods includes the current one. For example, 4 periods
                ' with the 2nd current gives 3. It is clamped to at least 1 so that the division
                ' further down never divides by zero or a negative number.
                Dim Secuencia As Integer = objPERIODO.SecuenciasMes - objPERIODO.SecuenciaActual + 1
                If (Secuencia <= 0) Then
                    Secuencia = 1
                End If

                Dim _TotBaseMensual As Double
                If (.Item("PGR1").Capturado = True) Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    _TotBaseMensual = .Item("PGR1").Total
                Else
                    ' The current PGR1 is assumed to repeat in each remaining period. For example,
                    ' 5000 * 3 plus 5000 accumulated gives a monthly base of 20000. A captured
                    ' PGR1 is instead taken as the whole monthly base.
                    _TotBaseMensual = (.Item("PGR1").Total * Secuencia) + objANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' With no positive PGR1, IMP1, CRED and SUBS are zeroed, so the net below is 0 and
                ' both 51 and 51A end at 0.
                If (.Item("PGR1").Total > 0) Then

                    Dim objTABLA As CLS_TABLAS_IMPUESTOS
                    Dim objTABLA2 As CLS_TABLAS_IMPUESTOS

                    objTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(_TotBaseMensual)
                    objTABLA2 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(_TotBaseMensual)

                    Dim objTABLA3 As CLS_TABLAS_IMPUESTOS
                    objTABLA3 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(_TotBaseMensual)

                    Dim rBase_ As Double
                    Dim rCuota_ As Double
                    Dim rIEX_ As Double
                    Dim rTOTALISPT_ As Double

                    If (.Item("IMP1").Capturado = True) Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        'Buscamos rango
                        'Obtenemos la base
                        rBase_ = objTABLA.LimiteInferior
                        'Obtenemos la cuota fija
                        rCuota_ = objTABLA.CuotaFija
                        'Obtenemos la tasa del ISR 
                        rIEX_ = objTABLA.Excedente / 100
                        rTOTALISPT_ = ((_TotBaseMensual - rBase_) * rIEX_) + rCuota_
                        ' Monthly tax less the IMP1 already withheld this month is what remains to
                        ' cover. For example, 3200 - 1000 = 2200 remaining.
                        .Item("IMP1").Total = rTOTALISPT_ - objANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If (.Item("CRED").Capturado = True) Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else

                        Dim rCREDITOISPT_ As Double
                        rCREDITOISPT_ = objTABLA3.CuotaFija
                        .Item("CRED").Total = (rCREDITOISPT_ - objANUALES.Item("CRED").AcumuladoMensual)
                    End If

                    ' Spreads the remainder over the remaining periods, so 2200 / 3 ≈ 733.33 this
                    ' period. Captured IMP1 and CRED values are divided as well, so they are
                    ' treated as monthly amounts.
                    .Item("IMP1").Total = (.Item("IMP1").Total / Secuencia)
                    .Item("CRED").Total = (.Item("CRED").Total / Secuencia)
                Else ' NO HAY PERCEPCIONES
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If
                Dim rTOTAL_ISR_ As Double
                rTOTAL_ISR_ = .Item("IMP1").Total - .Item("CRED").Total

                ' A net of exactly zero leaves 51 and 51A at 0.
                If (rTOTAL_ISR_ > 0) Then
                    .Item("51").Total = rTOTAL_ISR_
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = rTOTAL_ISR_
                End If

                ' A captured 51 replaces the net and clears 51A. A captured 51A is applied after
                ' it and clears 51, so 51A wins when both are captured.
                If (.Item("51").Capturado = True) Then

                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0

                End If

                If (.Item("51A").Capturado = True) Then

                    .Item("51A").Total = .Item("51A").Cap1
                    .Item("51").Total = 0

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & objTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
