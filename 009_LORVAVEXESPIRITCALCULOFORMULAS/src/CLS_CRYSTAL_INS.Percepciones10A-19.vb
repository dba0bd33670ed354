' Computes pay concepts for one worker. Each p_ method reads the captured inputs (Capturado, Cap1,
' Cap2, Cap3) of one entry in the concepts collection, keyed by code. It writes that entry's Total
' and splits the Total into Exento and Gravado. Several methods also add into running entries
' shared by the whole run, such as PGR1, EX10 and EXEN, while EX17 to EX19 are overwritten. Exento
' caps come from gPARAMS02, which supplies either the UMA daily value or the daily minimum wage.
' SUB_DESCANSO_ and SUB_FESTIVO_ return the same kind of split as an array instead of writing to
' the collection, and every method catches its own exception and shows it in a message box rather
' than passing it up.
#Region "IMPORTS"
Imports System.Data.SqlClient
Imports LORVAVEX.Core.Operaciones
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MANEJADOR.CLS_I_CONCEPTOS2_
Imports LORVAVEX.Core.Extensiones
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


#End Region
Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

#Region "Conceptos y Descuentos Automáticos"


    '------------------------------------------------------------------------------
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                    ByVal Dias As Double,
                                    ByVal MontoAnterior As Double,
                                    ByVal nExentos As Double,
                                    ByVal AcumEx As Double,
                                    ByVal ExentoUMA As Boolean) As Double()

        ' Returns an array with slots 0 to 4. Slot 0 is the double-pay amount SueldoDiario*2*Dias,
        ' slot 1 is the share to exempt on this call, slot 2 is the remainder from the first
        ' split, slot 3 is the running exempt total, and slot 4 is never written. With Dias zero
        ' or negative every slot stays 0. If an exception is caught, the function ends without a
        ' Return, so the caller receives Nothing.
        Dim l_TRABAJADOR As CLS_TRABAJADORc
        Dim mFACTOR As Double


        Dim l_montos(4) As Double

        Try
            l_TRABAJADOR = mTRABAJADOR
            If Dias > 0 Then
                ' The cap is five days of the chosen base for each unit in nExentos; for example,
                ' base 100 and nExentos 2 give mFACTOR 1000.
                mFACTOR = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos

                l_montos(0) = l_TRABAJADOR.SueldoDiario * 2 * Dias
                ' A worker at or below the daily minimum wage gets the whole double pay in slots 1
                ' and 3, with slot 2 left at 0, before the accumulated check below.
                If l_TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    l_montos(1) = l_montos(0)
                    l_montos(3) = l_montos(0)
                Else
                    ' Otherwise only half the double pay may count, up to mFACTOR. For example,
                    ' SueldoDiario 500, Dias 1 and mFACTOR 400 give an amount of 1000 whose half
                    ' (500) exceeds 400, so slot 1 is 400 and slot 2 is 600.
                    If l_montos(0) / 2 <= mFACTOR Then
                        l_montos(1) = l_montos(0) / 2
                        l_montos(2) = l_montos(0) / 2
                        l_montos(3) = l_montos(0) / 2
                    Else
                        l_montos(1) = mFACTOR
                        l_montos(2) = l_montos(0) - mFACTOR
                        l_montos(3) = mFACTOR
                    End If
                End If
                ' AcumEx is the amount already counted before this call. When adding this call's
                ' share would pass mFACTOR, slot 1 shrinks to what is left of the cap (never below
                ' 0) and slot 3 is pinned at mFACTOR. For example, mFACTOR 500, AcumEx 200 and
                ' slot 3 at 500 give slot 1 = 300 and slot 3 = 500.
                If AcumEx + l_montos(3) > mFACTOR Then
                    l_montos(1) = mFACTOR - AcumEx
                    If l_montos(1) < 0 Then l_montos(1) = 0
                    l_montos(3) = mFACTOR
                Else
                    ' While still within the cap, slot 3 becomes AcumEx plus this call's share.
                    l_montos(3) = AcumEx + l_montos(3)
                End If
            End If

            Return l_montos
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    '------------------------------------------------------------------------------
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                   ByVal Dias As Double,
                                   ByVal MontoAnterior As Double,
                                   ByVal nExentos As Double,
                                   ByVal AcumEx As Double,
                                    ByVal ExentoUMA As Boolean) As Double()

        ' Makes the same split as SUB_DESCANSO_, except that the nExentos argument is replaced by
        ' the number of days rounded up, so the cap grows with each started day.
        Dim l_TRABAJADOR As CLS_TRABAJADORc
        Dim mFACTOR As Double

        Dim l_montos(4) As Double

        Try
            l_TRABAJADOR = mTRABAJADOR
            If Dias > 0 Then
                Dim cEXENTOS As Double = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                ' Rounds positive Dias up to a whole count: 2.5 truncates to 2 and has a fraction
                ' left, giving 3, while 2.0 stays 2. The nExentos value passed in is discarded.
                nExentos = CDbl(IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias))))
                ' For example, base 100 and Dias 2.5 give mFACTOR = 100*5*3 = 1500.
                mFACTOR = cEXENTOS * 5 * nExentos
                l_montos(0) = l_TRABAJADOR.SueldoDiario * 2 * Dias
                If l_TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    l_montos(1) = l_montos(0)
                    l_montos(3) = l_montos(0)
                Else
                    If l_montos(0) / 2 <= mFACTOR Then
                        l_montos(1) = l_montos(0) / 2
                        l_montos(2) = l_montos(0) / 2
                        l_montos(3) = l_montos(0) / 2
                    Else
                        l_montos(1) = mFACTOR
                        l_montos(2) = l_montos(0) - mFACTOR
                        l_montos(3) = mFACTOR
                    End If
                End If
                ' The accumulated cap is applied here exactly as in SUB_DESCANSO_, after the
                ' per-call split.
                If AcumEx + l_montos(3) > mFACTOR Then
                    l_montos(1) = mFACTOR - AcumEx
                    If l_montos(1) < 0 Then l_montos(1) = 0
                    l_montos(3) = mFACTOR
                Else
                    l_montos(3) = AcumEx + l_montos(3)
                End If
            End If

            Return l_montos
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


#End Region
#Region "PERCEPCIONES"
#Region "Horas extras"
    ''' <summary>
    ''' Passes a captured amount straight through: when Capturado is set, Total takes Cap1;
    ''' otherwise Total keeps the value it already holds. Either way that Total is added into PGR1
    ''' and counts entirely as Gravado.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                ' PGR1 collects several concepts, so each call adds to it rather than setting it.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Converts Cap1 into pay at double the rate SueldoDiario/7; for example, Cap1 3 and
        ' SueldoDiario 700 give 3*100*2 = 600. Nothing changes when the concept is not captured.
        Try
            With mCONCEPTOS
                Dim l_TRABAJADOR = mTRABAJADOR
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (l_TRABAJADOR.SueldoDiario / 7) * 2
                    ' Exento and Gravado are reset first, so a zero Total leaves both at 0 rather
                    ' than carrying earlier values.
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    Dim SMD = CDbl(IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim mExento = (SMD) * 5
                    If .Item("10C").Total <> 0 Then
                        ' Full exemption is decided by the daily minimum wage, whichever
                        ' base AplicaUma picks for the cap.
                        If l_TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Above the minimum wage, half the Total may be Exento, up to five
                            ' days of the chosen base. For example, base 100 caps it at 500, so a
                            ' Total of 1400 splits into 500 Exento and 900 Gravado.
                            If (.Item("10C").Total / 2) <= mExento Then
                                .Item("10C").Exento = (.Item("10C").Total / 2)
                                .Item("10C").Gravado = (.Item("10C").Total / 2)
                            Else
                                .Item("10C").Exento = mExento
                                .Item("10C").Gravado = .Item("10C").Total - mExento
                            End If

                            ' The cap is shared with concepts 10, 17 and 18, using the Exento they
                            ' already hold, so those must be computed before this runs. When their
                            ' sum exceeds the cap, mExento - mEX is negative and clamps to 0,
                            ' leaving all of 10C as Gravado.
                            Dim mEX = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If mEX > mExento Then
                                .Item("10C").Exento = mExento - mEX
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If

                        End If
                        ' These running totals receive the Exento with +=; unlike 10A, this
                        ' concept adds nothing to PGR1.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "COMPENSACIONES"
#Region "COMPENSACION NOMINA"

    ''' <summary>
    ''' Works like 10A: a captured Cap1 becomes Total, and the Total is added to PGR1 and counts
    ''' entirely as Gravado.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes 13 only for workers whose trimmed ClaveCompania is one of five listed keys; for
        ' any other company, Total is reset to 0 and Exento and Gravado are left untouched. A
        ' captured non-zero Cap1 is used directly as the amount. A captured zero Cap1 with Cap3 =
        ' 1, or no capture at all, triggers the calculation from days worked. Nothing is added to
        ' PGR1.
        Dim l_TRABAJADOR As CLS_TRABAJADORc
        Dim mCONCEPTO As CLS_COLLECTION_CONCEPTOS
        Dim DiasCiclo As Double
        Dim SMD As Double
        Dim mDescuento As Double
        Dim mMonto As Double
        Dim mDiasV As Double
        Dim mDiasP As Double
        Dim mDAusentismo As Double
        Dim mCALCULO_REALIZADO As Boolean

        Dim pCOMPENSACION_RENTA As Double = 0
        Dim pEXTRAS As Double = 0

        Try
            With mPERIODO
                l_TRABAJADOR = mTRABAJADOR
                mCONCEPTO = mCONCEPTOS
                SMD = CDbl(IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                DiasCiclo = .Dias
                mDescuento = 0
                ' Total is zeroed before any branch, so the early exits below leave 13 at 0.
                mCONCEPTO.Item("13").Total = mDescuento
                If l_TRABAJADOR.ClaveCompania.Trim = "001" Or l_TRABAJADOR.ClaveCompania.Trim = "002" Or l_TRABAJADOR.ClaveCompania.Trim = "003" Or l_TRABAJADOR.ClaveCompania.Trim = "004" Or l_TRABAJADOR.ClaveCompania.Trim = "005" Then
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            mDescuento = mCONCEPTOS.Item("13").Total
                        Else
                            ' Cap3 = 1 asks for a calculation even though the concept was captured
                            ' with no amount; any other Cap3 keeps the amount at 0.
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                mCALCULO_REALIZADO = True
                            Else
                                mDescuento = 0
                                mCONCEPTOS.Item("13").Total = mDescuento
                            End If
                        End If
                    Else
                        mCALCULO_REALIZADO = True
                    End If

                    If mCALCULO_REALIZADO Then

                        ' Looks up the worker's row in gdtDATOsEXTRAS by trimmed Clave and reads
                        ' only the first match. A missing row, or DBNull in COMP_EJECUTIVA, counts
                        ' as False, so no amount is calculated.
                        Dim if_EjecutivoLaboral = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & l_TRABAJADOR.Clave.Trim & "'")
                        Dim l_bEjecutivoLaboral As Boolean = False
                        If if_EjecutivoLaboral.Length > 0 Then
                            l_bEjecutivoLaboral = CBool(IIf(IsDBNull(if_EjecutivoLaboral(0)("COMP_EJECUTIVA")) = False, if_EjecutivoLaboral(0)("COMP_EJECUTIVA"), False))
                        End If

                        If l_bEjecutivoLaboral Then

                            ' The key must match a whole list entry; an empty key never
                            ' matches. Exiting skips the Exento and Gravado assignment below.
                            If l_TRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & l_TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                Exit Function
                            End If
                            If l_TRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & l_TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            mDiasV = mCONCEPTO("DVIG").Total + mCONCEPTO("DVAC").Total + mCONCEPTO("SEPD").Total
                            ' The counted days are DVIG plus DVAC, DIASC and DPEND, minus DAUS,
                            ' plus DIASO, floored at 0. For example, DVIG 10, DVAC 2, DIASC 1,
                            ' DPEND 0, DAUS 1 and DIASO 3 give 15.
                            mDiasP = mCONCEPTO("DVAC").Total + mCONCEPTO("DIASC").Total + mCONCEPTO("DPEND").Total
                            mDAusentismo = mCONCEPTO("DAUS").Total
                            mDiasV = mCONCEPTO("DVIG").Total + mDiasP - mDAusentismo
                            mDiasV += mCONCEPTO("DIASO").Total
                            If mDiasV <= 0 Then mDiasV = 0

                            ' The ceiling works out to SMD*1.3 per day, which is 13 percent of ten
                            ' times SMD. The worker's 13 percent of SueldoDiario is used unless it
                            ' is larger than the ceiling. For example, SMD 100, SueldoDiario 1500
                            ' and 15 days give a ceiling of 1950 against a worker amount of 2925,
                            ' so 1950 is kept.
                            mMonto = SMD * 10 * 30 * 0.13 / 30 * mDiasV
                            mDescuento = (l_TRABAJADOR.SueldoDiario * 0.13) * mDiasV
                            If mDescuento > mMonto Then mDescuento = mMonto
                            ' Cap2 keeps the calculated amount alongside Total.
                            mCONCEPTO.Item("13").Cap2 = mDescuento
                            mCONCEPTO.Item("13").Total = mDescuento
                        End If

                    End If
                    ' Reached for each of the five companies unless an exclusion list exited
                    ' first. Gravado takes mDescuento, which is 0 when the worker is not flagged
                    ' or the captured amount was zero.
                    mCONCEPTO.Item("13").Exento = 0
                    mCONCEPTO.Item("13").Gravado = mDescuento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same captured pass-through into Total, PGR1 and Gravado as 10A.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    '-----------------------------------------------------------------------------------------------------
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unlike the other pass-throughs, Total is replaced only when Cap1 is non-zero, whatever
        ' Capturado says, so a zero Cap1 keeps any earlier Total.
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1

                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

#End Region
#End Region
#Region "Otras Percepciones/Deducciones"
    ''' <summary>
    ''' Total is Cap1 times double SueldoDiario, plus the amount in Cap2. Both branches give the
    ''' same product, and a captured zero Cap1 gives 0. For example, Cap1 2, SueldoDiario 400 and
    ''' Cap2 50 give 1650, which counts entirely as Gravado and is added to PGR1.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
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
    ''' When captured, Total is Cap1 times SueldoDiario, or the Cap2 amount when Cap1 is 0; when not
    ''' captured, the current Total is kept. The whole Total is Exento, and it is not added to PGR1.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * l_TRABAJADOR.SueldoDiario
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
#End Region
#Region "Gratificaciones y Prestamos a Justificar"
    ''' <summary>
    ''' A captured Cap1 replaces Total, then Cap2 is added on top whether captured or not. The
    ''' result goes into PGR1 and counts entirely as Gravado.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Applies the same Cap1 plus Cap2 pattern as 16A to concept 16B.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

#End Region
#Region "ANUALES"
#Region "Percepciones"
    '-------------------------------------------------------------------------------------------------
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Applies the same Cap1 plus Cap2 pattern as 16A, but the Total is not added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------------------------
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total is always recomputed as Cap1 times double SueldoDiario plus Cap2, captured or not,
        ' and is added to PGR1. Half the Total may be Exento, capped at five days of the chosen
        ' base when Cap1 is under 2 and at ten days otherwise. EX17 is overwritten rather than
        ' added to.
        Try
            Dim l_TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim UMA_VIGENTE = CDbl(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                .Item("17").Total = (.Item("17").Cap1 * l_TRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0
                If .Item("17").Cap1 < 2 Then
                    ' For example, with base 100, SueldoDiario 400, Cap1 1 and Cap2 0, the Total
                    ' is 800 and its half (400) is under the cap of 500, so Exento is 400. With
                    ' Cap1 3 the Total is 2400 and its half (1200) is over the cap of 1000, so
                    ' Exento is 1000 and Gravado is 1400.
                    .Item("17").Exento = If((.Item("17").Total / 2) > (UMA_VIGENTE * 5), UMA_VIGENTE * 5, (.Item("17").Total / 2))
                Else
                    .Item("17").Exento = If((.Item("17").Total / 2) > (UMA_VIGENTE * 10), UMA_VIGENTE * 10, (.Item("17").Total / 2))
                End If
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------------------------
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Mirrors the 17 calculation for concept 18 and writes its Exento into EX18.
        Try
            Dim l_TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                Dim UMA_VIGENTE = CDbl(IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                .Item("18").Total = (.Item("18").Cap1 * l_TRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0
                If .Item("18").Cap1 < 2 Then
                    .Item("18").Exento = If((.Item("18").Total / 2) > (UMA_VIGENTE * 5), UMA_VIGENTE * 5, (.Item("18").Total / 2))
                Else
                    .Item("18").Exento = If((.Item("18").Total / 2) > (UMA_VIGENTE * 10), UMA_VIGENTE * 10, (.Item("18").Total / 2))
                End If

                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------------------------
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Runs only when Cap1 or Cap2 is non-zero or the concept is captured. Cap2 takes priority
        ' and skips every exclusion check; Cap1 is used only when Cap2 is 0. Total is that count
        ' times SueldoDiario times gPARAMS02.PrimaDominical, and Exento is capped at one unit of
        ' the base per count, with Exento_UMA choosing the base.
        Try
            Dim l_TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS

                ' If Capturado is set but both Cap1 and Cap2 are 0, no branch runs and all values
                ' stay as they were.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        .Item("19").Total = .Item("19").Cap2 * l_TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim UMA = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' For example, Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give a
                        ' Total of 200. With base 80 the cap is 160, so Exento is 160 and Gravado
                        ' is 40.
                        If .Item("19").Total > (UMA * .Item("19").Cap2) Then
                            .Item("EX19").Total = UMA * .Item("19").Cap2
                            .Item("19").Exento = UMA * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' The lists are searched for the key wrapped in commas, without stripping
                        ' spaces or padding the list, so an entry matches only where the parameter
                        ' text has a comma on both sides of it.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & l_TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            ' An excluded worker has Capturado cleared and leaves without any
                            ' change to Total, Exento or EX19.
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & l_TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & l_TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' A worker whose Descanso1 or Descanso2 is DOMINGO is excluded in the same
                        ' way.
                        If l_TRABAJADOR.Descanso1.Trim = "DOMINGO" Or l_TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * l_TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim UMA = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Repeats the cap check of the Cap2 branch, with Cap1 as the count.
                        If .Item("19").Total > (UMA * .Item("19").Cap1) Then
                            .Item("EX19").Total = UMA * .Item("19").Cap1
                            .Item("19").Exento = UMA * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#End Region
#End Region
#End Region
End Class
