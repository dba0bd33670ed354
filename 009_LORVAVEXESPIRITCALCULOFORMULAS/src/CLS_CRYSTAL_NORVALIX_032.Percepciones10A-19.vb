' Computes payroll concept amounts for overtime, compensation, holiday-worked, rest-day-worked and
' Sunday-premium items, splitting each into Total, Exento (exempt) and Gravado (taxed). Every
' public method reads and writes entries of the shared concepts collection by code and takes its
' daily base from gPARAMS02, either the daily UMA or the minimum wage. Several methods add their
' Total to the "PGR1" entry or their exemption to "EX10", "EX17", "EX18", "EX19" or "EXEN", so
' each concept should be processed once per calculation. p_10C_HORAS_EXTRAS_FIJAS_ reads the
' Exento of "10", "17" and "18", so it depends on those having been computed before it. Each
' method catches its own exceptions and shows them in a message box instead of propagating them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO


#Region " CODIGO "

#Region " SUBRUTINAS INTERNAS "
    ''' <summary>
    ''' Returns a five-element array: (0) double pay for Dias, (1) exempt part, (2) taxed part, (3)
    ''' running exemption including AcumEx, capped at pdExento; index 4 stays zero. When Dias is
    ''' zero or negative, every element is zero. If an exception is caught, the function returns
    ''' Nothing.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Montos(4) As Double, pdExento As Double
        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    ' The exemption cap is five daily amounts per exempt unit. For example, a
                    ' daily UMA of 100 with nExentos 2 gives 1000.
                    pdExento = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5# * nExentos
                    Montos(0) = .SueldoDiario * 2 * Dias
                    ' At or below the minimum wage the whole double pay is exempt and the taxed
                    ' part stays zero.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0)
                        Montos(3) = Montos(0)
                    Else
                        ' Above it, half is exempt up to the cap. For example, SueldoDiario 300
                        ' and Dias 1 give 600; half is 300, and with a cap of 500 the result is
                        ' 300 exempt and 300 taxed.
                        If Montos(0) / 2 <= pdExento Then
                            Montos(1) = Montos(0) / 2
                            Montos(2) = Montos(0) / 2
                            Montos(3) = Montos(0) / 2
                        Else
                            Montos(1) = pdExento
                            Montos(2) = Montos(0) - pdExento
                            Montos(3) = pdExento
                        End If
                    End If

                    ' Folds in the exemption already used. For example, with AcumEx 400, a new
                    ' exemption of 300 and a cap of 500, the exempt part drops to 100 and the
                    ' running total becomes 500. It is floored at zero when AcumEx alone exceeds
                    ' the cap.
                    If AcumEx + Montos(3) > pdExento Then
                        Montos(1) = pdExento - AcumEx
                        If Montos(1) < 0# Then Montos(1) = 0#
                        Montos(3) = pdExento
                    Else
                        Montos(3) = AcumEx + Montos(3)
                    End If
                End If

            End With
            Return Montos

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except that the nExentos argument is replaced by the number of
    ''' days rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim Montos(4) As Double, pdExento As Double
        Try

            With mTRABAJADOR
                If Dias > 0 Then
                    Dim dMonto As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' This is a ceiling of Dias: 2.5 gives 3 and 2 gives 2, so each started day
                    ' earns a full exemption unit.
                    nExentos = CDbl(IIf(Dias - CDbl(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias)))
                    pdExento = dMonto * 5# * nExentos
                    Montos(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Montos(1) = Montos(0)
                        Montos(3) = Montos(0)
                    Else
                        If Montos(0) / 2 <= pdExento Then
                            Montos(1) = Montos(0) / 2
                            Montos(2) = Montos(0) / 2
                            Montos(3) = Montos(0) / 2
                        Else
                            Montos(1) = pdExento
                            Montos(2) = Montos(0) - pdExento
                            Montos(3) = pdExento
                        End If
                    End If

                    If AcumEx + Montos(3) > pdExento Then
                        Montos(1) = pdExento - AcumEx
                        If Montos(1) < 0# Then Montos(1) = 0#
                        Montos(3) = pdExento
                    Else
                        Montos(3) = AcumEx + Montos(3)
                    End If
                End If
            End With
            Return Montos

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function
#End Region


    ''' <summary>
    ''' Uses the captured Cap1 only when Capturado is set; otherwise it keeps whatever Total the
    ''' entry already held. The amount is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0.0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fixed overtime is Cap1 times a seventh of the daily wage, doubled. For example, Cap1 4 and
    ''' SueldoDiario 350 give 4 × 50 × 2 = 400. Nothing changes when the concept is not captured.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim pdExento As Double, pdtotal As Double
        Try
            With mCONCEPTOS
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0
                    ' An AplicaUma value of exactly "SI" selects the UMA; any other value selects
                    ' the minimum wage.
                    Dim pdmto As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    pdExento = pdmto * 5
                    If .Item("10C").Total <> 0 Then
                        ' The full-exemption test compares against pdmto, which may be the UMA,
                        ' whereas the private helpers compare against the minimum wage.
                        If mTRABAJADOR.SueldoDiario <= pdmto Then 'Exento
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half is exempt up to five daily amounts, as in the helpers.
                            If .Item("10C").Total / 2 <= (pdExento) Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = pdExento
                                .Item("10C").Gravado = .Item("10C").Total - pdExento
                            End If

                            ' The cap is shared with concepts 10, 17 and 18. When their exemptions
                            ' already exceed it, Max gives 0 and all of 10C becomes taxed (cap 500
                            ' and others 600 give exempt 0). When they stay within the cap, 10C
                            ' keeps its own exemption unchanged.
                            pdtotal = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If pdtotal <= pdExento Then : Else : .Item("10C").Exento = Math.Max(pdExento - pdtotal, 0#) : .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento : End If
                        End If
                        ' The exemption accumulates into EX10 and EXEN only when Total is nonzero.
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
    ''' Same capture pattern as 10A: fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then .Item("12").Total = .Item("12").Cap1
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0.0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Resets Total to 0 first, so for companies outside the listed keys the concept ends at zero
    ''' and Exento and Gravado are left untouched. Unlike the simpler concepts, Total is not added
    ''' to PGR1 here.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dlAcumDias As Double = 0.0
        Dim dlAcumFaltas As Double = 0.0, pdDiasBase As Double, pdBase As Double = 0.0, pdData As Double, dtot As Double


        Dim blnFondo As Boolean = False
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim pdmto As Double = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI",
                            gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        pdDiasBase = mPERIODO.Dias
                        pdData = 0
                        .Item("13").Total = pdData
                        ' Only these five company keys, trimmed, are handled.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or
                           mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or
                           mTRABAJADOR.ClaveCompania.Trim = "005" Then
                            ' A captured nonzero Cap1 is paid as given. A capture with Cap1 0 and
                            ' Cap3 = 1, or no capture at all, triggers the fund calculation. Any
                            ' other capture with Cap1 0 pays 0.
                            If mCONCEPTOS.Item("13").Capturado = True Then
                                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    pdData = mCONCEPTOS.Item("13").Total
                                Else
                                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                        blnFondo = True
                                    Else
                                        pdData = 0
                                        mCONCEPTOS.Item("13").Total = pdData
                                    End If
                                End If
                            Else
                                blnFondo = True
                            End If

                            If blnFondo = True Then
                                ' Single quotes in the key are doubled so the filter expression
                                ' stays valid. Only the first matching row is used, and a missing
                                ' row or a DBNull value counts as False.
                                Dim r() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "'")
                                Dim _compEjecutiva As Boolean = False
                                If r.Length > 0 Then
                                    _compEjecutiva = IIf(Not IsDBNull(r(0).Item("COMP_EJECUTIVA")), r(0).Item("COMP_EJECUTIVA"), False)
                                End If
                                If _compEjecutiva = True Then
                                    ' Exiting here leaves Total at 0 and skips setting Exento
                                    ' and Gravado at the end. The key is matched as a whole
                                    ' entry of the comma-separated list; an empty key matches none.
                                    If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function ' trabajadores con fondo excluidos del pago No Se Aparta
                                    If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function ' trabajadores con fondo excluidos del pago No Se Aparta
                                    pdBase = .Item("DVIG").Total +
                                             .Item("DVAC").Total +
                                             .Item("SEPD").Total
                                    dlAcumDias = .Item("DVAC").Total +
                                             .Item("DIASC").Total +
                                             .Item("DPEND").Total
                                    dlAcumFaltas = .Item("DAUS").Total
                                    ' The day base is DVIG + DVAC + DIASC + DPEND − DAUS + DIASO,
                                    ' floored at zero. For example, DVIG 15 and DAUS 1 with the
                                    ' rest zero give 14.
                                    pdBase = .Item("DVIG").Total + dlAcumDias - dlAcumFaltas
                                    pdBase += .Item("DIASO").Total
                                    If pdBase <= 0 Then pdBase = 0.0
                                    ' The cap works out to 1.3 daily amounts per base day. For
                                    ' example, pdmto 100 and a base of 14 give 1820.
                                    dtot = pdmto * 10 * 30 * 0.13 / 30 * pdBase

                                    ' Pays 13% of the daily wage per base day, limited by the cap.
                                    ' For example, SueldoDiario 1500 and base 14 give 2730, which
                                    ' is cut to 1820. Cap2 keeps the computed figure.
                                    pdData = mTRABAJADOR.SueldoDiario * 0.13 * pdBase
                                    If pdData > dtot Then pdData = dtot
                                    mCONCEPTOS.Item("13").Cap2 = pdData
                                    mCONCEPTOS.Item("13").Total = pdData
                                End If
                            End If
                            ' The concept is fully taxed. Gravado follows pdData, which is the
                            ' captured Cap1, the computed amount, or 0.
                            mCONCEPTOS.Item("13").Exento = 0
                            mCONCEPTOS.Item("13").Gravado = pdData
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture pattern as 10A: fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then .Item("13A").Total = .Item("13A").Cap1
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0.0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The override is triggered by any nonzero Cap1, regardless of the Capturado flag.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then .Item("14").Total = .Item("14").Cap1
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0.0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each double shift pays twice the daily wage. Both branches give the same Total for a given
    ''' Cap1, and Cap2 is then added as an extra amount.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' The refund is fully exempt and is not added to PGR1. When captured, it is Cap1 days of daily
    ''' wage or, if Cap1 is 0, the Cap2 amount. When not captured, the existing Total is kept.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap2 is added whether or not the concept is captured. The whole amount is taxed and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then .Item("16A").Total = .Item("16A").Cap1
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0.0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 16A: Cap2 is added on top of the captured amount, and everything is taxed and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then .Item("16B").Total = .Item("16B").Cap1
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0.0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same as 16A: Cap2 is added on top of the captured amount, and everything is taxed and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then .Item("17B").Total = .Item("17B").Cap1
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0.0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday worked pays double wage per day plus Cap2. Half is exempt, capped at five daily
    ''' amounts for Cap1 under 2 and ten otherwise. For example, Cap1 1, wage 400 and pdmto 100 give
    ''' 800 with 400 exempt; Cap1 3 gives 2400, whose half of 1200 is cut to 1000.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim pdmto As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI",
                           gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > pdmto * 5 Then
                            .Item("17").Exento = pdmto * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > pdmto * 10 Then
                            .Item("17").Exento = pdmto * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 is overwritten rather than accumulated, so it holds only this concept's
                    ' exemption.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as p_17_FESTIVOTRABAJADO_ for rest days worked, with the exemption written
    ''' to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim pdmto As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI",
                           gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > pdmto * 5 Then
                            .Item("18").Exento = pdmto * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > pdmto * 10 Then
                            .Item("18").Exento = pdmto * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Runs when Cap1 or Cap2 is nonzero or the concept is captured. A nonzero Cap2 takes
    ''' precedence over Cap1 and skips every exclusion check below.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim pdmto As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        If .Item("19").Cap2 <> 0 Then
                            ' Each Sunday pays the daily wage times the PrimaDominical factor. The
                            ' exemption is one daily amount per Sunday. For example, Cap2 2, wage
                            ' 400, factor 0.25 and pdmto 100 give 200, which is not above 200, so
                            ' it is fully exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Here the choice of UMA comes from the boolean Exento_UMA, not from
                            ' the AplicaUma text used by the other concepts.
                            pdmto = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > pdmto * .Item("19").Cap2 Then 'Exento
                                .Item("EX19").Total = pdmto * .Item("19").Cap2
                                .Item("19").Exento = pdmto * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                ' A key matches only where it sits between commas inside the
                                ' parameter text itself, since the list is not wrapped in commas
                                ' as it is in p_13.
                                If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                    ' Clearing Capturado and exiting leaves Total, Exento, Gravado
                                    ' and EX19 with their previous values.
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If

                                If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If


                                If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                ' Workers whose rest day is Sunday get no Sunday premium.
                                If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                    .Item("19").Capturado = False
                                    Exit Function
                                End If
                                ' Same per-Sunday calculation as the Cap2 path, using Cap1 as the
                                ' number of Sundays.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                pdmto = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > pdmto * .Item("19").Cap1 Then 'Exento
                                    .Item("EX19").Total = pdmto * .Item("19").Cap1
                                    .Item("19").Exento = pdmto * .Item("19").Cap1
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

#End Region


End Class
