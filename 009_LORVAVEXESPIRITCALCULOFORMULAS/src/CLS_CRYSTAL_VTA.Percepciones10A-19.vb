' Computes the amount, exempt part and taxable part of a series of payroll perception concepts for
' one worker. Each p_ function reads the captured inputs (Capturado, Cap1, Cap2, Cap3) of one
' concept in mCONCEPTOS and writes that concept's Total, Exento and Gravado back into the same
' collection. Most of them also add their Total to the PGR1 concept, so PGR1 grows with each call,
' and some record exempt amounts in EX10, EXEN, EX17, EX18 or EX19. Exempt caps come from the
' global gPARAMS02 (UMA_Diario or SalarioMinimoDf, chosen per concept), and p_13 also reads the
' global table gdtDATOsEXTRAS. p_10C reads the Exento of concepts 10, 17 and 18, so those count
' only if computed before it. Errors are shown in a message box and not rethrown, so a failing
' concept keeps whatever values were written before the failure.
Imports System.Data
Imports System.Data.SqlClient
Imports MinetraCOM
Imports MinetraLogic
Imports MinetraModel
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.Win32
Imports LORVAVEX.ESPIRIT.CONTROLES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MODULO_BASEDATOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GENERACION_TABLAS
Imports LORVAVEX.ESPIRIT.INPUTSBOX
Imports LORVAVEX.ESPIRIT.ERRORES

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region "PARTE 3 "

    ''' <summary>
    ''' Splits a double-paid amount into exempt and taxable parts and returns a five-slot array: 0
    ''' total, 1 exempt, 2 taxable, 3 the running exempt sum including AcumEx; slot 4 is never
    ''' written. The exempt cap nGPO_EX is five times the chosen daily base times nExentos. When
    ''' Dias is zero or negative every slot stays 0. If an exception occurs before the final
    ''' assignment, the function returns Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                   ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double,
                                   ByVal ExentoUMA As Boolean) As Double()
        Dim RES(4) As Double
        Try
            Dim T As CLS_TRABAJADORc
            T = mTRABAJADOR
            Dim nEXtur As Double
            Dim nGPO_EX As Double
            If Dias > 0 Then
                nEXtur = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                nGPO_EX = nEXtur * 5 * nExentos
                RES(0) = T.SueldoDiario * 2 * Dias
                ' A worker whose daily wage is at or below the base gets the whole amount exempt,
                ' and RES(2) stays 0.
                If T.SueldoDiario <= nEXtur Then
                    RES(1) = RES(0)
                    RES(3) = RES(0)
                Else
                    ' Example: SueldoDiario 300, Dias 1, base 100 and nExentos 1 give RES(0) 600
                    ' and nGPO_EX 500. Half is 300, which is within the cap, so 300 is exempt and
                    ' 300 taxable. With SueldoDiario 600, half would be 600, over the cap, giving
                    ' 500 exempt and 700 taxable.
                    If RES(0) / 2 <= nGPO_EX Then
                        RES(1) = RES(0) / 2
                        RES(2) = RES(0) / 2
                        'lo gravado del doble
                        RES(3) = RES(0) / 2
                    Else
                        RES(1) = nGPO_EX
                        RES(2) = RES(0) - nGPO_EX
                        RES(3) = nGPO_EX
                    End If
                End If
                'excedente de limite exento
                If AcumEx + RES(3) > nGPO_EX Then
                    ' Reached when AcumEx plus this exempt part passes the cap. The exempt part
                    ' becomes only the room left, never below 0, and the running sum is pinned at
                    ' the cap. Continuing the first example with AcumEx 250: 250 + 300 exceeds
                    ' 500, so RES(1) becomes 250 and RES(3) becomes 500. This step changes only
                    ' slots 1 and 3.
                    RES(1) = nGPO_EX - AcumEx
                    If RES(1) < 0 Then RES(1) = 0
                    RES(3) = nGPO_EX
                Else
                    ' Under the cap, the running sum simply accumulates this period's exempt part.
                    RES(3) = AcumEx + RES(3)
                End If
            End If
            SUB_DESCANSO_ = RES
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and return layout as SUB_DESCANSO_, except that the exempt-day count is derived
    ''' from Dias instead of being taken from the nExentos argument.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double,
                                  ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double,
                                  ByVal ExentoUMA As Boolean) As Double()
        Dim RES(4) As Double    '0= Total , 1= exento   , 2= gravado
        Try
            Dim T As CLS_TRABAJADORc
            T = mTRABAJADOR
            Dim nEXtur As Double
            Dim nGPO_EX As Double
            If Dias > 0 Then
                nEXtur = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' Rounds Dias up to a whole number through Decimal.Truncate: 2.5 gives 3 and 2
                ' stays 2, so the cap for 2.5 days at base 100 is 1500.
                nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                nGPO_EX = nEXtur * 5 * nExentos
                RES(0) = T.SueldoDiario * 2 * Dias
                If T.SueldoDiario <= nEXtur Then
                    RES(1) = RES(0)
                    RES(3) = RES(0)
                Else
                    If RES(0) / 2 <= nGPO_EX Then
                        RES(1) = RES(0) / 2
                        RES(2) = RES(0) / 2
                        'lo gravado del doble
                        RES(3) = RES(0) / 2
                    Else
                        RES(1) = nGPO_EX
                        RES(2) = RES(0) - nGPO_EX
                        RES(3) = nGPO_EX
                    End If
                End If
                'excedente de limite exento
                If AcumEx + RES(3) > nGPO_EX Then
                    RES(1) = nGPO_EX - AcumEx
                    If RES(1) < 0 Then RES(1) = 0
                    RES(3) = nGPO_EX
                Else
                    RES(3) = AcumEx + RES(3)
                End If
            End If
            SUB_FESTIVO_ = RES
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 as Total only when captured; otherwise the Total already in the concept is kept.
    ''' The whole amount counts toward PGR1 and is taxable, with nothing exempt.
    ''' </summary>
    Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Values the hours as Cap1 times a seventh of the daily wage, doubled: Cap1 3 and SueldoDiario
    ''' 350 give 3 × 50 × 2 = 300. Nothing happens when the concept is not captured; otherwise
    ''' Exento and Gravado are reset to 0 first. Being Overridable, a derived class can replace the
    ''' rule.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10C").Capturado Then
                    .Item("10C").Total = (.Item("10C").Cap1) * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim nEXTur As Double
                    Dim nGPO_EX As Double
                    nEXTur = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap here is five times the base, not scaled by days as in SUB_DESCANSO_.
                    nGPO_EX = nEXTur * 5
                    If .Item("10C").Total <> 0 Then
                        If mTRABAJADOR.SueldoDiario <= nEXTur Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            'lo gravado del doble
                            If .Item("10C").Total / 2 <= nGPO_EX Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = nGPO_EX
                                .Item("10C").Gravado = .Item("10C").Total - nGPO_EX
                            End If
                            ' If the exempt parts of concepts 10, 17 and 18 together already
                            ' exceed the cap, this concept loses its exemption entirely and
                            ' becomes fully taxable. Those three must hold their current-period
                            ' Exento when this runs.
                            Dim nEXED As Double
                            nEXED = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If nEXED > nGPO_EX Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If
                        End If
                        ' The exempt part is added into both EX10 and EXEN, so both totals grow
                        ' with each call.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture rule as p_10A: Cap1 replaces Total only when captured, and the result is added
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to workers whose trimmed company key is 001 through 005. For any other company,
    ''' Total is set to 0 and Exento and Gravado keep their earlier values. Inside that group, a
    ''' captured nonzero Cap1 is used as is. A captured zero Cap1 with Cap3 equal to 1, or an
    ''' uncaptured concept, triggers the computed amount. A captured zero Cap1 with any other Cap3
    ''' gives 0. Unlike its neighbours, this function does not add to PGR1.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim nBASE As Double
        Dim nVal As Double
        Dim nEJEC As Double
        Dim nvacaciones As Double = 0
        Dim nausentismo As Double = 0
        Dim v_restaBaseFond As Boolean = False
        Try
            With mCONCEPTOS
                ' nEJEC is the chosen daily base; it enters only the cap nVal below.
                nEJEC = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim nDIAS = mPERIODO.Dias
                Dim nDASI As Double
                nDASI = 0
                .Item("13").Total = nDASI
                If mTRABAJADOR.ClaveCompania.Trim() = "001" Or mTRABAJADOR.ClaveCompania.Trim() = "002" Or mTRABAJADOR.ClaveCompania.Trim() = "003" Or mTRABAJADOR.ClaveCompania.Trim() = "004" Or mTRABAJADOR.ClaveCompania.Trim() = "005" Then
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            nDASI = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                v_restaBaseFond = True
                            Else
                                nDASI = 0
                                mCONCEPTOS.Item("13").Total = nDASI
                            End If
                        End If
                    Else
                        v_restaBaseFond = True
                    End If

                    If v_restaBaseFond Then


                        Dim coltrab() As DataRow
                        Dim v_compensacion_ejecutiva As Boolean = False

                        ' Looks up the worker's extra-data row by key, doubling single quotes so
                        ' the key is a valid filter literal. With no row, or with a null
                        ' COMP_EJECUTIVA column, the worker is not eligible and the amount stays
                        ' 0.
                        coltrab = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "'")
                        If coltrab.Length > 0 Then
                            v_compensacion_ejecutiva = IIf(Not IsDBNull(coltrab(0)("COMP_EJECUTIVA")), coltrab(0)("COMP_EJECUTIVA"), False)
                        End If
                        If v_compensacion_ejecutiva Then
                            ' The key is matched as a whole entry of the comma-separated list; an empty key
                            ' matches none. Jumping to SaleFuncion leaves Total at the 0 set above and
                            ' leaves Exento and Gravado unchanged.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then GoTo SaleFuncion
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then GoTo SaleFuncion

                            nBASE = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                            nvacaciones = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                            nausentismo = mCONCEPTOS.Item("DAUS").Total

                            ' The base days are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus
                            ' DIASO. This replaces the sum assigned two lines above, so SEPD does
                            ' not take part.
                            nBASE = mCONCEPTOS.Item("DVIG").Total + nvacaciones - nausentismo
                            nBASE += mCONCEPTOS.Item("DIASO").Total

                            ' Absences larger than the credited days give a base of 0, and so a
                            ' zero amount.
                            If nBASE <= 0 Then nBASE = 0
                            ' nVal reduces to nEJEC × 1.3 × nBASE, and the paid amount is the
                            ' smaller of that and 13% of the daily wage per base day. Example:
                            ' nEJEC 100, nBASE 15 and SueldoDiario 1200 give nVal 1950 against
                            ' 2340 before the cap, so Cap2 and Total become 1950.
                            nVal = nEJEC * 10 * 30 * 0.13 / 30 * nBASE
                            nDASI = mTRABAJADOR.SueldoDiario * 0.13 * nBASE
                            If nDASI > nVal Then nDASI = nVal
                            .Item("13").Cap2 = nDASI
                            .Item("13").Total = nDASI
                        End If

                    End If
                    ' Within the company group the whole amount is taxable. When the worker is not
                    ' eligible, nDASI is still 0, so Gravado becomes 0.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = nDASI
                End If


SaleFuncion:
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture rule as p_12: Cap1 replaces Total only when captured, then the amount goes to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes no account of Capturado: any nonzero Cap1 becomes Total, and a zero Cap1 keeps the
    ''' Total already present.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("14").Cap1 <> 0 Then
                    mCONCEPTOS.Item("14").Total = mCONCEPTOS.Item("14").Cap1
                End If

                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays Cap1 days at double the daily wage. The uncaptured branch applies the same formula, so
    ''' the two paths differ only in that a captured zero Cap1 forces 0. Example: Cap1 1.5 and
    ''' SueldoDiario 400 give 1200.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = (.Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                End If


                ' Cap2 is added on top as a direct amount, so 1200 with Cap2 100 yields 1300.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured concept uses Cap1 days at the daily wage, or Cap2 as a fixed amount when Cap1 is
    ''' 0. The whole Total is exempt, and it is not added to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = (.Item("16").Cap1 * mTRABAJADOR.SueldoDiario)
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 when captured, plus Cap2; when not captured, Cap2 is added to whatever Total
    ''' already holds. The amount is fully taxable and added to PGR1.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_16A, applied to concept 16B.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_16A, applied to concept 17B.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays Cap1 days at double wage plus Cap2, and exempts half of the total. That half is capped
    ''' at five times the base when Cap1 is below 2, and at ten times otherwise. Example: Cap1 1,
    ''' SueldoDiario 600, Cap2 0 and base 100 give Total 1200; half is 600, over 500, so Exento is
    ''' 500 and Gravado 700.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim nEXTur As Double
                nEXTur = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total / 2) > (nEXTur * 5) Then
                        .Item("17").Exento = (nEXTur * 5)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                Else
                    If (.Item("17").Total / 2) > (nEXTur * 10) Then
                        .Item("17").Exento = (nEXTur * 10)
                    Else
                        .Item("17").Exento = (.Item("17").Total / 2)
                    End If
                End If

                ' EX17 is overwritten rather than accumulated, so it reflects only the latest
                ' call. p_10C reads the Exento of 17 for its own cap.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_17, for concept 18. With Cap1 2, SueldoDiario 300 and base 100, Total is 1200
    ''' and half is 600, within the cap of 1000, so 600 is exempt.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim nEXTur As Double
                nEXTur = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    If (.Item("18").Total / 2) > (nEXTur * 5) Then
                        .Item("18").Exento = (nEXTur * 5)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                Else
                    If (.Item("18").Total / 2) > (nEXTur * 10) Then
                        .Item("18").Exento = (nEXTur * 10)
                    Else
                        .Item("18").Exento = (.Item("18").Total / 2)
                    End If
                End If

                ' EX18 is overwritten, not accumulated.
                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when Cap1 and Cap2 are both 0 and the concept is not captured. A nonzero Cap2
    ''' takes precedence and is paid without the exclusion checks; otherwise Cap1 is used after
    ''' them. The exempt part is capped at the chosen daily base times the number of days.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then GoTo SALE
                Dim nBASE As Double
                If .Item("19").Cap2 <> 0 Then
                    ' Example: Cap2 2, SueldoDiario 500, PrimaDominical 0.25 and base 100 give
                    ' Total 250. That is over the cap of 200, so Exento and EX19 become 200 and
                    ' Gravado 50.
                    .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    nBASE = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .Item("19").Total > nBASE * .Item("19").Cap2 Then
                        .Item("EX19").Total = nBASE * .Item("19").Cap2
                        .Item("19").Exento = nBASE * .Item("19").Cap2
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                ElseIf .Item("19").Cap1 <> 0 Then
                    'Evalua si la prima dominical está en los departamentos, puestos o tipos de trabajador que No pagan prima dominical
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim() & ",") <> 0 Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim() & ",") <> 0 Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If
                    ' Workers with Sunday as either rest day are excluded in the same way.
                    If mTRABAJADOR.Descanso1.Trim() = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim() = "DOMINGO" Then
                        .Item("19").Capturado = False
                        Exit Function
                    End If

                    .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    nBASE = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If .Item("19").Total > nBASE * .Item("19").Cap1 Then
                        .Item("EX19").Total = nBASE * .Item("19").Cap1
                        .Item("19").Exento = nBASE * .Item("19").Cap1
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    Else
                        .Item("EX19").Total = .Item("19").Total
                        .Item("19").Exento = .Item("19").Total
                        .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
' Target of the early exit when nothing is captured; no values are written on that path.
SALE:
    End Function
#End Region

End Class
