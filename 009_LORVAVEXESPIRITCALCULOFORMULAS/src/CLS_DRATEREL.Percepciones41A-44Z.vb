' Computes one worker's savings-fund payments, attendance and productivity bonuses, and fuel
' vouchers for a payroll period. Each routine reads and writes entries of a concept collection
' keyed by code strings. Most routines settle a concept's Total from captured values
' (Cap1/Cap2/Cap3) or from a rule. They then add it to a running accumulator (PGR1 or PSGR) and
' split it into Exento and Gravado. Routines depend on each other's results, so call order
' matters: 41B reads 40B, which 41C writes, and 44Z sums 44, 44A and 28 and then zeroes them.
' Errors are caught and shown in a message box, and concepts already updated keep their values.
Option Strict Off
Imports System.Math
Imports CALCULO.FORMULAS
Imports LORVAVEX.INTERFAZ.CONSTANTES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets the attendance bonus. A captured Cap2 overrides Cap1. For company "012" at month end, a
    ''' fixed amount is added based on characters 5 to 7 of the trimmed position key; for example
    ''' "ABCD610X" gives "610", which adds 150. If the concept is not captured, Total keeps its
    ''' current value and the bonus is added on top of it. The result is copied to 53E and added to
    ''' PGR1, and it is all taxable.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS


                With mTRABAJADOR
                    ' The innermost With makes the unqualified .IsMesFin below read from the
                    ' period, not from the worker.
                    With mPERIODO
                        If mCONCEPTOS.Item("41A").Capturado Then
                            If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2
                            Else
                                mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1
                            End If
                        End If

                        'PREMIO AL AHORRO
                        If mTRABAJADOR.ClaveCompania.Trim = "012" And .IsMesFin Then
                            ' Mid is 1-based, so this tests positions 5 to 7. A key shorter than 5
                            ' characters gives an empty string, which matches no group, so nothing
                            ' is added. The three groups test different codes, so a position
                            ' receives at most one bonus.
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                                mCONCEPTOS.Item("41A").Total += 100
                            End If

                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                                mCONCEPTOS.Item("41A").Total += 150
                            End If

                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                                mCONCEPTOS.Item("41A").Total += 80
                            End If

                        End If

                        'PREMIO POR REGRESAR SII
                        mCONCEPTOS.Item("53E").Total = mCONCEPTOS.Item("41A").Total

                        'PERCEPCION GRAVADA
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41A").Total

                        'CALCULO DE DEDUCCION No Gravado
                        mCONCEPTOS.Item("41A").Exento = 0
                        ' Exento is forced to 0, so Gravado always equals Total. PGR1 is increased
                        ' rather than assigned, so running this routine twice adds the bonus to
                        ' PGR1 twice.
                        mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento
                    End With

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets perfect attendance. A captured Cap1 wins. Otherwise, company "005" with branch "005"
    ''' takes the captured Cap1 of 40B (not its Total). Any other worker keeps the current Total.
    ''' The Total is then added to PGR1 as fully taxable.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS


                With mTRABAJADOR
                    'PREMIO ASISTENCIA PERFECTA
                    If mCONCEPTOS.Item("41B").Capturado Then
                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("41B").Cap1

                    ElseIf .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then

                        mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1

                    End If


                    'ASISTENCIA PERFECTA punto 99 contrato
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41B").Total

                    'CALCULO DE DEDUCCION No Gravado
                    mCONCEPTOS.Item("41B").Exento = 0
                    mCONCEPTOS.Item("41B").Gravado = mCONCEPTOS.Item("41B").Total - mCONCEPTOS.Item("41B").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the attendance bonus measured in daily wages. A captured Cap1 counts days, so Cap1 = 2
    ''' with SueldoDiario = 350 gives 700. Without a capture, the rule applies only to company
    ''' "002", factor category "S", types SNA/SPA and departments 304/1022, which are paid one daily
    ''' wage. Both branches copy the result into 40B with its own taxable split. 40B is not added to
    ''' PGR1 here; only 41C is.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS


                With mTRABAJADOR

                    'PREMIO ASISTENCIA
                    If mCONCEPTOS.Item("41C").Capturado Then
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total

                        'CALCULO DE DEDUCCION No Gravado
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                    ElseIf .ClaveCompania.Trim = "002" And .CategoriaFactor = "S" And (.TipoTrabajador.Trim = "SNA" Or .TipoTrabajador.Trim = "SPA") And (.ClaveDepartamento.Trim = "304" Or .ClaveDepartamento.Trim = "1022") Then

                        mCONCEPTOS.Item("41C").Total = mTRABAJADOR.SueldoDiario

                        ' si algún día de descanso sorteó o laboró o tuvo incapacidades entonces no paga premio de asistencia
                        If (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total) <> 0 Or mCONCEPTOS.Item("DIASR").Total <> 0 Then
                            mCONCEPTOS.Item("41C").Total = 0
                        End If

                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total

                        'CALCULO DE DEDUCCION No Gravado
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento

                    End If


                End With


                'PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("41C").Total
                'CALCULO DE DEDUCCION No Gravado
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the productivity bonus. If it is not captured, the existing Total is
    ''' kept. The Total is added to PGR1 as fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS


                'PREMIO productividad
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                'PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("41D").Total
                'CALCULO DE DEDUCCION No Gravado
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as 41D, applied to the sales-productivity concept 41E.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS


                'PREMIO PRODUCTIVIDAD
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                'PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("41E").Total
                'CALCULO DE DEDUCCION No Gravado
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund contribution (42) and its exempt share. The monthly limit, equal
    ''' to 10 times the base times 30 days times 0.13, is prorated to the days being paid. The
    ''' exempt share is reduced by the amount already exempted this month. The taxable excess is
    ''' added to PSGR. The routine also checks the payroll type, company and department or position
    ''' exclusions.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim mDIAS_FONDO As Double
        Dim mDVIG, mDIASC, mFondoAhorro As Double
        Dim xDvac, xSalFalt As Double


        mDIASC = 0.0#

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Option Strict Off allows IIf, which returns Object, to be assigned to a
                        ' Double. Taxable and exempt limits can use different bases, because each
                        ' has its own UMA flag.
                        Dim xSalMin As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim xSalMinExe As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim xGra, xExe, xTopeExe As Double
                        xDvac = .Item("DVAC").Total

                        ' In mode "F", vacation days are left out of both the proration below and
                        ' the payable days.
                        If MOD_CALCULO = "F" Then
                            xDvac = 0
                        End If


                        xGra = xSalMin * 30 * 10 * 0.13 ' 10 = Tope de 10 UMAS de acuerdo al Art. 27 Fraccion V de la LISR 2018
                        ' Worked example: with a base of 100, the monthly limit is 100 × 30 × 10 ×
                        ' 0.13 = 3900, which is 130 per day. Fifteen paid days then give a cap of
                        ' 1950.
                        xGra = xGra / 30 * (.Item("DNOM").Total + xDvac + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        xExe = xSalMinExe * 30 * 10 * 0.13 ' se suman 10 dias de salariominimo, equiv. a 13 veces el SM en un año como max.
                        xExe = xExe - mANUALES.Item("EX42").AcumuladoMensual 'RESTANDO LO EXENTO ACUMULADO EN MES
                        ' Flooring at 0 means that once this month's exemption is used up,
                        ' everything beyond it becomes taxable.
                        If xExe <= 0 Then xExe = 0

                        mDIAS_FONDO = mPERIODO.Dias

                        ''''''''''''''''''' FONDO DE AHORRO MENSUAL '''''''''''''''',

                        If mCONCEPTOS.Item("42").Capturado = True Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                mFondoAhorro = mCONCEPTOS.Item("42").Total

                            Else
                                mFondoAhorro = 0
                                mCONCEPTOS.Item("42").Total = mFondoAhorro
                            End If

                            ' In mode "F" without the finiquito flag, the captured values are
                            ' erased and Capturado is cleared. A later recalculation therefore
                            ' goes through the rule branch instead.
                            If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito = True Then 'AND MESFIN AND FALTAS NO  PAGA
                                mFondoAhorro = 0
                                mCONCEPTOS.Item("42").Cap1 = mFondoAhorro
                                mCONCEPTOS.Item("42").Cap2 = mFondoAhorro
                                mCONCEPTOS.Item("42").Cap3 = mFondoAhorro
                                mCONCEPTOS.Item("42").Total = mFondoAhorro
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            .Item("42").Exento = mFondoAhorro

                            '*********************************ENTRA FONDO DE AHORRO***********************************************
                        ElseIf InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            'NO PAGA FONDO EXCEPCION
                            Exit Try
                        ElseIf InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            'NO PAGA FONDO EXCEPCION
                            Exit Try
                        Else
                            mDVIG = .Item("DVIG").Total + xDvac + .Item("SEPD").Total + .Item("DPEND").Total

                            ' Credited days are vacation (unless mode "F"), DIASC, DPEND and SEPD.
                            ' Faltas are absences not offset by DIASO.
                            mDIASC = xDvac + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            xSalFalt = .Item("DAUS").Total - .Item("DIASO").Total 'FALTAS


                            ' Payable days = valid days + credited days − uncovered absences. For
                            ' example, DVIG = 15, credited = 0, DAUS = 3 and DIASO = 1 give 15 − 2
                            ' = 13. A negative result is clamped to 0.
                            mDVIG = .Item("DVIG").Total + mDIASC - xSalFalt

                            If mDVIG <= 0 Then mDVIG = 0 'SE CUBRIERON TODAS LAS FALTAS


                            ' Only the first character of the worker type picks the rate: "S" uses
                            ' FondoAhorroSp, and anything else uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "S" Then
                                xTopeExe = gPARAMS02.FondoAhorroSp
                            Else
                                xTopeExe = gPARAMS02.FondoAhorroCp
                            End If


                            ' For example, a daily wage of 400 over 13 days with a rate of 0.1
                            ' gives 520. Cap1 is reused to store the payable days, not a captured
                            ' amount.
                            mFondoAhorro = mTRABAJADOR.SueldoDiario * mDVIG * xTopeExe
                            .Item("42").Cap1 = mDVIG  'DIAS X PAGAR
                            .Item("42").Total = mFondoAhorro

                            If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito = True Then 'AND MESFIN AND FALTAS NO  PAGA
                                mFondoAhorro = 0
                                mCONCEPTOS.Item("42").Cap1 = mFondoAhorro
                                mCONCEPTOS.Item("42").Cap2 = mFondoAhorro
                                mCONCEPTOS.Item("42").Cap3 = mFondoAhorro
                                mCONCEPTOS.Item("42").Total = mFondoAhorro
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' The contribution is capped at the prorated limit. The exempt part is
                            ' then the smaller of the capped amount and the remaining monthly
                            ' exemption. For example, 1950 capped against 1500 remaining gives
                            ' Exento = 1500.
                            If mFondoAhorro > xGra Then mFondoAhorro = xGra

                            If mFondoAhorro > xExe Then
                                .Item("42").Exento = xExe
                            Else
                                .Item("42").Exento = mFondoAhorro
                            End If
                        End If
                        ' Total is rewritten with the capped value, replacing the uncapped amount
                        ' written above.
                        .Item("42").Total = mFondoAhorro

                        .Item("EX42").Total = .Item("42").Exento

                        ' PSGR receives only the taxable excess, for example 1950 − 1500 = 450.
                        ' This happens before the payroll-type-6 clearing below, so PSGR keeps
                        ' that excess even when 42 is then zeroed.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                        'cuando se calcula el finiquito (tipo de nomina = 6)
                        'elimina el total gravado y exento del fondo de ahorro para no confundir
                        If mPERIODO.TipoNomina = 6 Then ''liquidacion
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0

                        End If
                        ' For company "001", the worker's extra data is looked up. Single quotes
                        ' are doubled so the key cannot break the Select filter expression.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                            Dim mRows() As DataRow
                            mRows = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                            Dim mCOMP_EJECUTIVA As Boolean = False
                            If mRows.Length > 0 Then
                                ' IIf evaluates both arms, and a DBNull column becomes False. When
                                ' the flag is set and concept 13 is positive, the fund amount is
                                ' subtracted from 13 and 13 becomes fully taxable. Under payroll
                                ' type 6, 42 is already 0, so nothing is subtracted.
                                mCOMP_EJECUTIVA = IIf(Not IsDBNull(mRows(0)("COMP_EJECUTIVA")), mRows(0)("COMP_EJECUTIVA"), False)
                                'RESTO EN CASO DE SER COMP EJECUTIVA EL FAHORRO A PREMIOS TAQUILLA
                                If mCOMP_EJECUTIVA AndAlso .Item("13").Total > 0 Then
                                    .Item("13").Total -= .Item("42").Total
                                    .Item("13").Exento = 0
                                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                End If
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
    ''' Fund interest takes the first nonzero captured value in the order Cap1, Cap2, Cap3, or 0 if
    ''' none. Without a capture, Total is left as it is. Both Exento and Gravado are zeroed, and
    ''' nothing is added to PGR1 or PSGR here.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                'INTERES FONDO DE AHORRO (CAPITULADO)
                With .Item("42A")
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
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the fuel-voucher amount, which is added to PGR1 as fully taxable.
    ''' Concept 43 is also written by the liquidation routine further down, so whichever runs last
    ''' decides its Total.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'VALES GASOLINA
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                'PERCEPCION GRAVADA
                .Item("PGR1").Total += .Item("43").Total
                'CALCULO DE DEDUCCION No Gravado
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund of the worker's part of the fund. A captured value uses the Cap1/Cap2/Cap3 cascade
    ''' and leaves Exento, Gravado and EX44 untouched. Otherwise, the balance for 54 becomes the
    ''' Total, all of it exempt, and is added to EX44.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                'DEVOLUCION FONDO DE AHORRO TRABAJADOR
                With .Item("44")
                    If .Capturado = True Then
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
                        ' Checking for Nothing lets a worker with no 54 balance keep the existing
                        ' Total.
                        If Not mSALDOS.Item("54") Is Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                            .Exento = .Total
                            .Gravado = 0
                            mCONCEPTOS.Item("EX44").Total += .Total
                        End If
                    End If
                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Refund of the employer's part, read from balance 54A. It accumulates into the same EX44 as
    ''' the worker refund, so EX44 holds the sum of both exempt refunds.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS
                'DEVOLUCION FONDO DE AHORRO EMPRESA
                With .Item("44A")
                    If .Capturado = True Then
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
                        If Not mSALDOS.Item("54A") Is Nothing Then
                            .Total = mSALDOS.Item("54A").Saldo
                            .Exento = .Total
                            .Gravado = 0

                            mCONCEPTOS.Item("EX44").Total += .Total
                        End If
                    End If

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Liquidation of the worker's fund. Without a capture, it is concept 54's annual accumulation
    ''' minus half of 71's Total. For example, 6000 − 800 / 2 = 5600. Exento and Gravado are not set
    ''' here.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS


                With .Item("43")
                    If .Capturado = True Then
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
                        .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                    End If
                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employer-side counterpart that uses 54A's annual accumulation. It also subtracts half of 71,
    ''' so the two halves together deduct 71 once in full.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS


                With .Item("43A")
                    If .Capturado = True Then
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
                        .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                    End If

                End With


            End With


        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines the fund refunds. The cascade has no final Else, so if all captured values are
    ''' zero, Total is kept. Without a capture, it sums 44, 44A and 28; for example, 3000 + 3000 +
    ''' 500 = 6500.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With .Item("44Z")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        End If
                    Else
                        .Total = mCONCEPTOS.Item("44").Total + mCONCEPTOS.Item("44A").Total + mCONCEPTOS.Item("28").Total
                    End If
                    ' The three source concepts are zeroed in every case, so this routine must run
                    ' after the routines that fill them and after anything that reads their
                    ' Totals. EX44 is not cleared.
                    mCONCEPTOS.Item("44").Total = 0
                    mCONCEPTOS.Item("44A").Total = 0
                    mCONCEPTOS.Item("28").Total = 0
                    .Exento = 0
                    .Gravado = 0
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

End Class
