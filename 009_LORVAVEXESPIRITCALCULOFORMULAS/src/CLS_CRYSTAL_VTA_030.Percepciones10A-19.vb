' Computes, for one worker and period, the Total of each earnings concept held in mCONCEPTOS under
' a code key, and splits it into its Exento and Gravado parts. Each p_ method reads its own
' entry's captured values (Cap1, Cap2, Cap3, Capturado) and the worker's SueldoDiario, and writes
' Total, Exento and Gravado back into that entry. Most methods also add Total into the shared
' "PGR1" entry with +=, and some write the exempt amount into companion entries such as "EX10",
' "EXEN", "EX17", "EX18" and "EX19", so calling a method twice in one pass adds its amount twice.
' Exemption limits come from gPARAMS02.UMA_Diario or SalarioMinimoDf, chosen per concept. Every
' method catches any exception, shows it in a MessageBox and carries on, which can leave an entry
' partly updated.
Imports System.Data.SqlClient
Imports MinetraSqlUtilities.MinetraSqlUtilities
Imports MinetraLogic
Imports ESPIRIT.DAT_BASE
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FORMS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_VTA_030

    Implements I_FORMULARIO

    '=================================================================================================================
    '       FUNCIONES COMUNES
    '=================================================================================================================
    '=================================================================================================================

    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Slot 0 receives the doubled pay, slot 1 this call's exempt amount, slot 2 the rest, and
        ' slot 3 the running exempt total including AcumEx. Slot 4 is never assigned. When Dias is
        ' zero or negative, every slot stays at zero.
        Dim mTOTALES(4) As Double
        Try
            Dim TRABAJADOR = mTRABAJADOR
            If Dias > 0 Then
                ' ExentoUMA selects the daily base: UMA_Diario when it is True, SalarioMinimoDf
                ' otherwise.
                Dim SalarioMinimo = CType(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                ' The exemption cap is the base times 5 times nExentos; a base of 100 with
                ' nExentos 2 gives 1000.
                Dim ACUMULADOR = SalarioMinimo * 5 * nExentos
                ' The pay is two daily wages per day, and fractional days are allowed:
                ' SueldoDiario 300 with Dias 1.5 gives 900.
                mTOTALES(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                ' A worker earning at or below the base has the whole amount counted as exempt,
                ' and slot 2 stays at 0.
                If TRABAJADOR.SueldoDiario <= SalarioMinimo Then
                    mTOTALES(1) = mTOTALES(0)
                    mTOTALES(3) = mTOTALES(0)
                Else
                    ' Above the base, half the pay is eligible for exemption, up to the cap. With
                    ' a cap of 500, a pay of 900 gives exempt 450 and rest 450; a pay of 1200
                    ' gives half 600, which exceeds 500, so exempt is 500 and rest is 700.
                    If mTOTALES(0) / 2 <= ACUMULADOR Then
                        mTOTALES(1) = mTOTALES(0) / 2
                        mTOTALES(2) = mTOTALES(0) / 2
                        mTOTALES(3) = mTOTALES(0) / 2
                    Else
                        mTOTALES(1) = ACUMULADOR
                        mTOTALES(2) = mTOTALES(0) - ACUMULADOR
                        mTOTALES(3) = ACUMULADOR
                    End If
                End If

                ' AcumEx is the exemption already used by earlier calls. With cap 500, AcumEx 300
                ' and 450 exempt here, the sum is 750 and exceeds the cap, so slot 1 becomes 200
                ' and slot 3 becomes 500. Slot 2 keeps the value set above.
                If AcumEx + mTOTALES(3) > ACUMULADOR Then

                    mTOTALES(1) = (ACUMULADOR - AcumEx)
                    ' When AcumEx alone already exceeds the cap, the remaining room is negative
                    ' and is clamped to zero.
                    If mTOTALES(1) < 0 Then mTOTALES(1) = 0
                    mTOTALES(3) = ACUMULADOR
                Else
                    ' Under the cap, slot 3 carries the new running exempt total for the next
                    ' call.
                    mTOTALES(3) = AcumEx + mTOTALES(3)
                End If
            End If
            Return mTOTALES
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same arithmetic as SUB_DESCANSO_ with the same five-slot result, except that the
    ''' nExentos argument is ignored and rebuilt from Dias.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mTOTALES(4) As Double
        Try
            Dim TRABAJADOR = mTRABAJADOR
            If Dias > 0 Then
                Dim SalarioMinimo = CType(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)

                ' nExentos becomes Dias rounded up to a whole number. Dias 2.5 gives Fix 2 with a
                ' remaining fraction of 0.5, so the result is 3; Dias 2 stays 2. Dias is known to
                ' be positive here.
                nExentos = CType(IIf(Dias - Convert.ToDouble(Fix(CType(Dias, Decimal))) > 0, Fix(CType(Dias, Decimal)) + 1, Fix(CType(Dias, Decimal))), Double)

                ' The cap counts every started day as a full day: base 100 with Dias 2.5 gives 100
                ' × 5 × 3 = 1500.
                Dim ACUMULADOR = SalarioMinimo * 5 * nExentos
                mTOTALES(0) = TRABAJADOR.SueldoDiario * 2 * Dias


                If TRABAJADOR.SueldoDiario <= SalarioMinimo Then
                    mTOTALES(1) = mTOTALES(0)
                    mTOTALES(3) = mTOTALES(0)
                Else
                    If mTOTALES(0) / 2 <= ACUMULADOR Then
                        mTOTALES(1) = mTOTALES(0) / 2
                        mTOTALES(2) = mTOTALES(0) / 2
                        mTOTALES(3) = mTOTALES(0) / 2
                    Else
                        mTOTALES(1) = ACUMULADOR
                        mTOTALES(2) = mTOTALES(0) - ACUMULADOR
                        mTOTALES(3) = ACUMULADOR
                    End If

                End If

                If AcumEx + mTOTALES(3) > ACUMULADOR Then

                    mTOTALES(1) = (ACUMULADOR - AcumEx)
                    If mTOTALES(1) < 0 Then mTOTALES(1) = 0
                    mTOTALES(3) = ACUMULADOR
                Else
                    mTOTALES(3) = AcumEx + mTOTALES(3)
                End If
            End If
            Return mTOTALES
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SP
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mANUALES"></param>
    ''' <param name="mSALDOS"></param>
    ''' <param name="mTIEMPoEXTRA"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Any exception is reported and swallowed, and entries may keep whatever was written
        ' before the failure.
        Try
            With mCONCEPTOS
                ' When the entry is not captured, Total keeps its incoming value and is still
                ' added to PGR1.
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total

                ' This concept is entirely Gravado.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SP
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSHrs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' The method does nothing unless the entry is captured, and then it recomputes Total
        ' rather than taking Cap1 as an amount.
        Try
            With mCONCEPTOS
                If .Item("10C").Capturado Then
                    ' Cap1 is multiplied by one seventh of the daily wage, doubled. For example,
                    ' Cap1 3.5 with SueldoDiario 700 gives 3.5 × 100 × 2 = 700.
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' AplicaUma must equal exactly "SI" to use UMA_Diario; any other value selects
                    ' SalarioMinimoDf.
                    Dim SalarioMinimo = CType(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                    ' The cap here is a flat five times the base and does not scale with Cap1.
                    Dim ACUMULADOR = SalarioMinimo * 5
                    ' A zero Total leaves Exento and Gravado at 0 and adds nothing to EX10 or
                    ' EXEN.
                    If .Item("10C").Total <> 0 Then

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half the Total is exempt up to the cap: with cap 500, Total 700
                            ' gives 350 and 350, and Total 1400 gives Exento 500 and Gravado 900.
                            If .Item("10C").Total / 2 <= ACUMULADOR Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = ACUMULADOR
                                .Item("10C").Gravado = .Item("10C").Total - ACUMULADOR
                            End If
                            ' This check reads the current Exento of entries 10, 17 and 18, so it
                            ' sees their values for this pass only if those have already been
                            ' computed. If their sum exceeds the cap, for example 600 against 500,
                            ' the whole Total of 10C becomes Gravado. The check runs only for
                            ' workers above the base.
                            Dim Exe As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If Exe > ACUMULADOR Then .Item("10C").Exento = 0
                            .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                        End If
                        ' EX10 and EXEN accumulate with +=, so other concepts can contribute to
                        ' the same totals.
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
    ''' SP
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same capture-or-keep pattern as 10A, fully Gravado and added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SP
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DiasDescuento As Double = 0
        Dim DiasDescuento_US As Double = 0
        Dim fCapturado As Boolean = False
        Try
            With mCONCEPTOS
                ' Only an AplicaUma of "SI" selects UMA_Diario as the base for the cap below.
                Dim mSALARIO_MINIMO As Double = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                '-----------------------------
                Dim maxFondo As Double
                Dim DiasLaborados As Double = mPERIODO.Dias
                Dim mCOMPENSACION As Double = 0
                ' Total is reset to zero first, so a worker outside the listed companies ends with
                ' Total 0 while Exento and Gravado are left untouched.
                .Item("13").Total = mCOMPENSACION
                ' The compensation applies only when the trimmed ClaveCompania equals one of these
                ' five keys.
                If (mTRABAJADOR.ClaveCompania.Trim = "001") Or (mTRABAJADOR.ClaveCompania.Trim = "002") Or (mTRABAJADOR.ClaveCompania.Trim = "003") _
                         Or (mTRABAJADOR.ClaveCompania.Trim = "004") Or (mTRABAJADOR.ClaveCompania.Trim = "005") Then


                    ' There are four outcomes here. Captured with a nonzero Cap1 uses Cap1 as the
                    ' amount. Captured with Cap1 zero and Cap3 equal to 1 computes the amount.
                    ' Captured with Cap1 zero and any other Cap3 gives zero. Not captured computes
                    ' the amount.
                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            mCOMPENSACION = mCONCEPTOS.Item("13").Total
                        Else
                            If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                fCapturado = True
                            Else
                                mCOMPENSACION = 0
                                mCONCEPTOS.Item("13").Total = mCOMPENSACION
                            End If
                        End If
                    Else
                        fCapturado = True
                    End If


                    If fCapturado Then
                        ' Single quotes in the worker key are doubled so the DataTable.Select
                        ' filter string stays valid.
                        Dim drsDats() As DataRow = gdtDATOsEXTRAS.Select(String.Concat("CLAVE_TRABAJADOR = '", mTRABAJADOR.Clave.Trim.Replace("'", "''"), "'"))
                        Dim xsbtcompEjectIndef As Boolean = False
                        ' Only the first matching row is read. With no row, or a DBNull in
                        ' COMP_EJECUTIVA, nothing is computed and mCOMPENSACION stays at its
                        ' earlier value.
                        If drsDats.Length > 0 Then xsbtcompEjectIndef = IIf(Not IsDBNull(drsDats(0).Item("COMP_EJECUTIVA")), drsDats(0).Item("COMP_EJECUTIVA"), False)

                        If xsbtcompEjectIndef Then
                            ' The key is matched as a whole entry of the comma-separated list; an
                            ' empty key matches none. Any match leaves the function with Total at the
                            ' zero set above, and Exento and Gravado are not assigned on this pass.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                            maxFondo = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total
                            ' The day count is DVIG + DVAC + DIASC + DPEND − DAUS + DIASO, read
                            ' from the Total of other entries, which must already hold this
                            ' period's values. For example, 10, 2, 0, 1, 3 and 5 give 15.
                            DiasDescuento = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total
                            DiasDescuento_US = .Item("DAUS").Total
                            DiasDescuento = .Item("DVIG").Total + DiasDescuento - DiasDescuento_US
                            DiasDescuento += .Item("DIASO").Total
                            ' Negative day counts are clamped to zero, which makes both the
                            ' compensation and the cap zero.
                            If DiasDescuento <= 0 Then DiasDescuento = 0
                            ' The daily cap simplifies to base × 1.3 (the × 30 and / 30 cancel). A
                            ' base of 100 gives 130 per day, or 1950 for 15 days.
                            Dim Fondo_Max As Double = (mSALARIO_MINIMO * 10 * 30 * 0.13) / 30
                            Fondo_Max = Fondo_Max * DiasDescuento
                            ' The amount is 13% of the daily wage per day. A wage of 200 over 15
                            ' days gives 390, below the cap; a wage of 1200 gives 2340, which is
                            ' cut to 1950.
                            mCOMPENSACION = mTRABAJADOR.SueldoDiario * 0.13 * DiasDescuento
                            If mCOMPENSACION > Fondo_Max Then mCOMPENSACION = Fondo_Max
                            ' The computed amount is kept in Cap2 as well as in Total.
                            mCONCEPTOS.Item("13").Cap2 = mCOMPENSACION
                            mCONCEPTOS.Item("13").Total = mCOMPENSACION
                        End If
                    End If
                    ' All of the compensation is Gravado; in the Cap1 branch this is Cap1, and in
                    ' the zero branch it is 0.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = mCOMPENSACION
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SP
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same capture-or-keep pattern, fully Gravado and added to PGR1.
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SP
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The test is on a nonzero Cap1 rather than on Capturado; a zero Cap1 keeps the
                ' incoming Total.
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try

    End Function

    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry with Cap1 zero gives Total 0. In every other case Total is Cap1
                ' days times two daily wages, whether or not the entry is captured.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Cap2 is added in every case as an extra amount: Cap1 1.5 with wage 400 gives
                ' 1200, and Cap2 100 makes it 1300.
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
    ''' Devolucion credito FONACOT (16)
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry uses Cap1 as days of wage, or the Cap2 amount when Cap1 is
                ' zero; an uncaptured entry keeps its incoming Total.
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * (mTRABAJADOR.SueldoDiario)
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If


                End If
                ' This concept is entirely Exento and is not added to PGR1.
                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SP
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is not reset when the entry is not captured, so Cap2 is added to whatever
                ' Total already held.
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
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
    ''' SP
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same pattern as 16A: Cap2 is always added on top of either Cap1 or the incoming
                ' Total.
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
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
    ''' SP
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same pattern as 16A: Cap2 is always added on top of either Cap1 or the incoming
                ' Total.
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' ExentoUMA here holds the base amount itself, selected by AplicaUma, rather than
                ' a flag.
                Dim ExentoUMA = CType(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                ' Total is recomputed on every call regardless of Capturado: Cap1 days times two
                ' daily wages, plus Cap2.
                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0

                ' Under 2 days the exemption is capped at 5 times the base, otherwise at 10 times.
                ' With base 100 and wage 400, 1 day gives Total 800 and Exento 400; 3 days give
                ' Total 2400, half 1200, and Exento 1000.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > (ExentoUMA * 5) Then
                        .Item("17").Exento = (ExentoUMA * 5)
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > (ExentoUMA * 10) Then
                        .Item("17").Exento = (ExentoUMA * 10)
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If
                ' EX17 is overwritten with =, unlike EX10, which is accumulated.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' ExentoUMA holds the base amount selected by AplicaUma.
                Dim ExentoUMA = CType(IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                ' Total is recomputed on every call: Cap1 days times two daily wages, plus Cap2.
                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0

                ' The same 5-times and 10-times base caps as concept 17 apply, split at 2 days.
                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > (ExentoUMA * 5) Then
                        .Item("18").Exento = (ExentoUMA * 5)
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > (ExentoUMA * 10) Then
                        .Item("18").Exento = (ExentoUMA * 10)
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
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

    'Primas Dominicales pagadas = Dias capturados X Sueldo Diario X factor de Prima Dominical

    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Nothing happens unless a day count is given or the entry is captured; otherwise
                ' every value is left as it came in.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    ' Cap2 takes precedence over Cap1, and the Cap2 path skips the exclusion
                    ' checks below.
                    If .Item("19").Cap2 <> 0 Then
                        ' The premium is days × daily wage × gPARAMS02.PrimaDominical; with a
                        ' factor of 0.25, 2 days and wage 400 give 200.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim ExentoUMA As Double
                        ' Here Exento_UMA is used as a flag to choose the base.
                        ExentoUMA = CType(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                        ' The exemption limit is one base per day. Continuing the example, base
                        ' 100 × 2 = 200 is not exceeded, so all 200 is exempt; wage 600 gives 300,
                        ' so Exento is 200 and Gravado is 100.
                        If .Item("19").Total > ExentoUMA * .Item("19").Cap2 Then
                            .Item("EX19").Total = ExentoUMA * .Item("19").Cap2
                            .Item("19").Exento = ExentoUMA * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    Else
                        If .Item("19").Cap1 <> 0 Then
                            ' The trimmed key, wrapped in commas, is searched as a substring of
                            ' the parameter string as stored; a nonzero InStr position counts as
                            ' True. Any hit clears Capturado and exits before Total, Exento,
                            ' Gravado and EX19 are assigned.
                            If (InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",")) Then .Item("19").Capturado = False : Exit Function
                            If (InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",")) Then .Item("19").Capturado = False : Exit Function
                            If (InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",")) Then .Item("19").Capturado = False : Exit Function
                            ' A worker with DOMINGO as either rest day is excluded the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function
                            ' Same formula and limit as the Cap2 path, using Cap1 days.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim ExentoUMA As Double
                            ExentoUMA = CType(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf), Double)
                            If .Item("19").Total > ExentoUMA * .Item("19").Cap1 Then
                                .Item("EX19").Total = ExentoUMA * .Item("19").Cap1
                                .Item("19").Exento = ExentoUMA * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

End Class
