' Computes payroll earning concepts 14 through 20C for one worker in one period. Each method reads
' the Cap1, Cap2 and Capturado values of its own entry in the shared concept collection and writes
' Total, Exento and Gravado, with Gravado usually set to Total minus Exento. Other entries of the
' same collection act as shared state: PGR1 and EXEN hold running sums, EX17, EX18 and EX19 hold
' exempt parts, and DVAC, DFXV and SEPD carry day counts between methods. Exemption ceilings and
' the Sunday premium factor come from the global gPARAMS02, and amounts scale with the worker's
' SueldoDiario. Order matters: p_19 must run before p_19A, and p_20 and p_20A before p_20B and
' p_20C, because the later methods read what the earlier ones wrote.
#Region "IMPORTACIONES"
Imports System
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Net.Dns
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Data.SqlClient


Imports Procesos.NOMINA
Imports Procesos.NOMINA.SERVICIOS

Imports Minetra.Aplicacion

#End Region

Partial Public Class CLS_IXBEFEN : Implements I_FORMULARIO

#Region " VARIABLES "

#End Region

    ''' <summary>
    ''' Splits a captured retroactive payment into parts. Cap1 is taken as the taxable amount and
    ''' Cap2 as the exempt amount, and the two are summed into Total. Example: Cap1 500 and Cap2 200
    ''' give Total 700, add 500 to PGR1 and add 200 to EXEN. The zero checks only skip assigning a
    ''' zero, so the result is the same as copying Cap1 and Cap2 directly.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mRETROACTIVOGRAVADO As Double = 0
                Dim mRETROACTIVOEXENTO As Double = 0

                If .Item("14").Cap1 <> 0 Then mRETROACTIVOGRAVADO = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then mRETROACTIVOEXENTO = .Item("14").Cap2

                .Item("14").Total = mRETROACTIVOGRAVADO + mRETROACTIVOEXENTO
                ' PGR1 and EXEN are running sums shared with the other methods. They are added to,
                ' not set, so calling this method twice on the same collection counts the payment
                ' twice.
                .Item("PGR1").Total += mRETROACTIVOGRAVADO
                .Item("EXEN").Total += mRETROACTIVOEXENTO
                .Item("14").Exento = mRETROACTIVOEXENTO
                .Item("14").Gravado = mRETROACTIVOGRAVADO
            End With
        Catch ex As Exception
            ' Exceptions are shown in a message box and not rethrown, so the caller continues with
            ' whatever fields were written before the failure. Every method here handles errors
            ' this way.
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Values Cap1 as a count of days paid at twice the worker's daily wage and adds Cap2 as a flat
    ''' amount. The whole result is taxable and is added to PGR1. Example: Cap1 2, SueldoDiario 300
    ''' and Cap2 100 give 2 × 600 + 100 = 1300.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' Both branches give the same Total. When Capturado is set and Cap1 is zero, the
                ' product would be zero anyway, so the outcome depends only on Cap1, Cap2 and the
                ' daily wage.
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
    ''' Copies the captured amount Cap1 into Total only when Capturado is set. Otherwise Total keeps
    ''' whatever value it already held, and that value is still added to PGR1 and treated as fully
    ''' taxable.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("15A").Capturado Then
                    .Item("15A").Total = .Item("15A").Cap1
                End If
                .Item("PGR1").Total += .Item("15A").Total
                .Item("15A").Exento = 0
                .Item("15A").Gravado = .Item("15A").Total - .Item("15A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays Cap1 days at the daily wage plus Cap2 as an amount, all taxable and added to PGR1.
    ''' Example: Cap1 3 at a wage of 250 plus Cap2 50 gives 800.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                ' Inside the nested With, a leading dot binds to the innermost block, mCONCEPTOS,
                ' so worker fields are reached through the mTRABAJADOR name.
                With mCONCEPTOS
                    ' With Cap1 zero, Total is not reset here, so Cap2 is added on top of whatever
                    ' Total already held.
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario

                    End If
                    .Item("16").Total += .Item("16").Cap2

                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies Cap1 into Total as a fully taxable amount. Unlike most neighbouring methods, it does
    ''' not add the amount to PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                .Item("16A").Total = .Item("16A").Cap1

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total, adds it to PGR1 and treats all of it as taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                .Item("16B").Total = .Item("16B").Cap1

                .Item("PGR1").Total += .Item("16B").Total

                ''''OJO, SI SE DA COMO AGUINALDO, QUITARLO DEL CALCULO DE LA PMO, PORQUE UNA VZ DADO, QUEDA COMO 
                ''''AGUINALDO, NO PUEDE INCORPORARSE EL IMPORTE AL CALCULO DE LA PMO

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When Capturado is set, Total becomes the captured amount Cap1; otherwise Total keeps its
    ''' prior value. The result is fully taxable and is not added to PGR1.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16C").Capturado Then
                    .Item("16C").Total = .Item("16C").Cap1
                End If
                .Item("16C").Exento = 0
                .Item("16C").Gravado = .Item("16C").Total - .Item("16C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap2 overrides the day-based value. Cap1 2 at a daily wage of 300 gives 600, but a
    ''' Cap2 of 450 makes Total 450. Without Capturado, Total keeps its prior value, and nothing is
    ''' added to PGR1.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("16D").Capturado Then
                    If .Item("16D").Cap1 <> 0 Then
                        .Item("16D").Total = .Item("16D").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    If .Item("16D").Cap2 <> 0 Then
                        .Item("16D").Total = .Item("16D").Cap2
                    End If
                End If
                .Item("16D").Exento = 0
                .Item("16D").Gravado = .Item("16D").Total - .Item("16D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function

    ''''FESTIVOS TRABAJADOS
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Pays Cap1 holidays at double the daily wage plus Cap2 as an amount. It then exempts half
        ' the total, capped at 5 base days when Cap1 is under 2 and at 10 base days otherwise.
        ' Example with base 100 and wage 400: Cap1 1 gives Total 800 and Exento 400. Cap1 3 gives
        ' Total 2400, whose half of 1200 is capped to 1000, leaving Gravado 1400.
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    Dim mBaseExentoDescanso As Double

                    ' The base is UMA_Diario when AplicaUma is exactly "SI" and SalarioMinimoDf
                    ' otherwise. IIf reads both parameters before choosing.
                    mBaseExentoDescanso = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2

                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' The test is on Cap1, so a fractional count such as 1.5, or a zero, falls
                    ' under the 5-day ceiling.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > mBaseExentoDescanso * 5 Then
                            .Item("17").Exento = mBaseExentoDescanso * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > mBaseExentoDescanso * 10 Then
                            .Item("17").Exento = mBaseExentoDescanso * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 accumulates, so this exempt part is added to anything already stored
                    ' there.
                    .Item("EX17").Total += .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Exento and Gravado are cleared first, so without Capturado the concept reports no taxable
    ''' amount even if Total still holds an earlier value. When captured, Cap1 days are paid at the
    ''' daily wage, the day count is written (not added) to DFXV, and the whole amount is taxable.
    ''' Nothing is added to PGR1.
    ''' </summary>
    Public Function P_17A_DESC_FECT_X_VAC_SDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mBASEEXENTOVACAS As Double = IIf(.Item("17A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("17A").Exento = 0
                    .Item("17A").Gravado = 0
                    If .Item("17A").Capturado Then
                        .Item("17A").Total = .Item("17A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DFXV").Total = .Item("17A").Cap1
                        .Item("17A").Gravado = .Item("17A").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("P_17A_DESC_FECT_X_VAC_SDO : " & ex.Message)
        End Try


    End Function

    ''''FESTIVOS TRABAJADOS
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' When Capturado is set, Cap1 is taken as an already computed amount and stored as a fully
        ' taxable Total. No exemption ceiling is applied, and nothing is added to PGR1 or EX17.
        Try
            With mCONCEPTOS
                Dim mBaseExentoDescanso As Double
                mBaseExentoDescanso = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("17B").Exento = 0
                    .Item("17B").Gravado = .Item("17B").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same double-pay, half-exempt rule as concept 17, with the same ceilings of 5 or
    ''' 10 base days chosen by whether Cap1 is under 2.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    Dim mBaseExentoDescanso As Double

                    mBaseExentoDescanso = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2

                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > mBaseExentoDescanso * 5 Then
                            .Item("18").Exento = mBaseExentoDescanso * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > mBaseExentoDescanso * 10 Then
                            .Item("18").Exento = mBaseExentoDescanso * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' EX18 is assigned rather than added to, so after the call it holds only this
                    ' concept's exempt part, unlike EX17 in the holiday method.
                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Sunday premium as days × daily wage × gPARAMS02.PrimaDominical and exempts up
    ''' to one base amount per day. The base is UMA_Diario when Exento_UMA is True and
    ''' SalarioMinimoDf otherwise. Example: 1 day at 500 with a factor of 0.25 and a base of 100
    ''' gives Total 125, Exento 100 and Gravado 25.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            ' Nothing is done unless a day count is present or the concept is captured.
            If (mCONCEPTOS("19").Cap1) <> 0 Or (mCONCEPTOS("19").Cap2) <> 0 Or mCONCEPTOS("19").Capturado Then
                With mTRABAJADOR
                    With mCONCEPTOS

                        '''''''''''''''''''''BUSCAR PRIMA DOMINICAL DEL EMPLEADO
                        Dim mBASEEXENTO As Double

                        ' Cap2 takes precedence over Cap1 and skips the exclusion checks below, so
                        ' a Cap2 entry is paid even for workers those checks would exclude.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            mBASEEXENTO = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > mBASEEXENTO * .Item("19").Cap2 Then
                                ' EX19 is assigned here. p_19A later adds its own share and moves
                                ' the sum into EXEN, so this method must run first or its
                                ' assignment would replace that share.
                                .Item("EX19").Total = mBASEEXENTO * .Item("19").Cap2
                                .Item("19").Exento = mBASEEXENTO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        Else
                            If .Item("19").Cap1 <> 0 Then
                                '''''''''''''''''''''''DOMINICAL NO PARA EMPLEADOS TEMPORALES
                                With mTRABAJADOR
                                    ' Each exclusion list is searched for ",key,", so a parameter
                                    ' list must begin and end with a comma for its first and last
                                    ' entries to match. For example, ",T,E," excludes worker type
                                    ' T.
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & .TipoTrabajador.Trim & ",") <> 0 Then
                                        mCONCEPTOS("19").Capturado = False
                                        ' Exit Function leaves before Total, Exento, Gravado or
                                        ' EX19 are written, so the concept keeps its prior values
                                        ' with Capturado cleared.
                                        Exit Function
                                    End If
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & .ClaveDepartamento.Trim & ",") <> 0 Then
                                        mCONCEPTOS("19").Capturado = False
                                        Exit Function
                                    End If
                                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & .ClavePuesto.Trim & ",") <> 0 Then
                                        mCONCEPTOS("19").Capturado = False
                                        Exit Function
                                    End If
                                    ' A worker whose first or second rest day is DOMINGO is also
                                    ' excluded.
                                    If .Descanso1.Trim = "DOMINGO" Or .Descanso2.Trim = "DOMINGO" Then
                                        mCONCEPTOS("19").Capturado = False
                                        Exit Function
                                    End If
                                End With

                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                mBASEEXENTO = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > mBASEEXENTO * .Item("19").Cap1 Then
                                    .Item("EX19").Total = mBASEEXENTO * .Item("19").Cap1
                                    .Item("19").Exento = mBASEEXENTO * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End With
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Adds a captured Sunday premium whose exempt share joins the one p_19 left in EX19, then
    ''' moves EX19 into EXEN. Example: Cap1 300 over Cap2 2 days with a base of 100 gives Exento 200
    ''' and Gravado 100.
    ''' </summary>
    Public Function p_19A_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("19A").Capturado Then
                    .Item("19A").Total = .Item("19A").Cap1
                    .Item("19A").Exento = 0
                    .Item("19A").Gravado = .Item("19A").Total

                    ' Total is Cap1 as an amount, and Cap2 is a day count used only to cap the
                    ' exemption. With Cap2 zero, Exento stays 0 and the whole total is taxable.
                    If .Item("19A").Cap2 <> 0 Then
                        ' The base here is chosen by the AplicaUma text, whereas p_19 uses the
                        ' Exento_UMA flag.
                        Dim mBASEEXENTO As Double = IIf(.Item("19A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19A").Total > mBASEEXENTO * .Item("19A").Cap2 Then
                            .Item("EX19").Total += mBASEEXENTO * .Item("19A").Cap2
                            .Item("19A").Exento = mBASEEXENTO * .Item("19A").Cap2
                            .Item("19A").Gravado = .Item("19A").Total - .Item("19A").Exento
                        Else
                            .Item("EX19").Total += .Item("19A").Total
                            .Item("19A").Exento = .Item("19A").Total
                            .Item("19A").Gravado = .Item("19A").Total - .Item("19A").Exento
                        End If
                    End If
                End If
                ' This line runs even when 19A is not captured, so EXEN receives the exemption
                ' p_19 stored in EX19. Calling the method twice adds it twice.
                .Item("EXEN").Total += .Item("EX19").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_19A_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets vacation pay from captured input or from the day count already in DVAC. When captured,
    ''' Cap1 days are paid at the daily wage and copied into DVAC; if Cap1 is zero, Cap2 is used as
    ''' the amount. When not captured, the DVAC days are paid at the daily wage and written back
    ''' into Cap1, which p_20B and p_20C later read.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mPGOSEPTD As Double = 0
                    Dim mDVACAC As Double = 0
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                            .Item("DVAC").Total = .Item("20").Cap1
                        Else
                            If .Item("20").Cap2 <> 0 Then
                                .Item("20").Total = .Item("20").Cap2
                            End If
                        End If
                    Else
                        ' Without a capture and with DVAC at zero or below, Total keeps its prior
                        ' value.
                        If .Item("DVAC").Total > 0 Then
                            mDVACAC = .Item("DVAC").Total
                            ' For period categories starting with "S", Cap2 receives days ×
                            ' 1.1666, so 6 days give 6.9996; for other categories it is 0. In this
                            ' branch Cap2 holds a day figure, not an amount, and Total is the same
                            ' either way.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                                mPGOSEPTD = (mDVACAC * 1.1666)
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * mDVACAC
                                .Item("20").Cap1 = mDVACAC
                                .Item("20").Cap2 = mPGOSEPTD
                            Else
                                mPGOSEPTD = 0
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * mDVACAC
                                .Item("20").Cap1 = mDVACAC
                                .Item("20").Cap2 = mPGOSEPTD
                            End If
                        End If
                    End If
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
        Exit Function
    End Function

    ''''VACACION NO DISFRUTADAS 30/06/2016
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Pays non-enjoyed vacation days: captured Cap1 days at the daily wage, or, without
        ' capture, the DVAC day count, which is copied into Cap1 for p_20B. In the captured case
        ' DVAC.Cap1 is overwritten with this concept's Cap1, including zero, replacing what p_20
        ' wrote.
        Try

            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is cleared first, so for any TipoFactor other than SA or SE the concept ends at zero
    ''' while Exento and Gravado keep earlier values. For SA and SE, a captured Cap1 amount is used;
    ''' otherwise the pay is six times the combined day counts of concepts 20 and 20A. Example: 6
    ''' and 0 days give 36.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With (mTRABAJADOR)
                With mCONCEPTOS
                    .Item("20B").Total = 0
                    ' The list is searched for ",key,", so only a whole entry of "SA,SE" qualifies.
                    If InStr(",SA,SE,", "," & mTRABAJADOR.TipoFactor.Trim & ",") <> 0 Then 'Según tokenes de nómina
                        If .Item("20B").Capturado Then
                            .Item("20B").Total = .Item("20B").Cap1
                        Else
                            ' This reads the Cap1 values that p_20 and p_20A write, so both must
                            ' already have run for this period.
                            .Item("20B").Total = 6 * (.Item("20").Cap1 + .Item("20A").Cap1)
                        End If
                        .Item("20B").Exento = 0
                        .Item("20B").Gravado = .Item("20B").Total - .Item("20B").Exento
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs only for period categories starting with "S". Without capture, the extra days are
    ''' 20.Cap1 × 1.1666 − 20.Cap1, or 0.1666 per vacation day, paid at the daily wage. Example: 6
    ''' days at a wage of 300 give 0.9996 days and a Total of 299.88. It reads the Cap1 that p_20
    ''' sets, so it must run after p_20.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With (mTRABAJADOR)
                With mCONCEPTOS
                    If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        If .Item("20C").Capturado Then
                            .Item("20C").Total = .Item("20C").Cap1
                        Else
                            Dim mSeptimo As Double
                            mSeptimo = (.Item("20").Cap1 * 1.1666) - .Item("20").Cap1
                            .Item("20C").Cap1 = mSeptimo
                            .Item("20C").Total = mSeptimo * mTRABAJADOR.SueldoDiario
                            ' SEPD is added to, not set, so repeated calls accumulate the extra
                            ' days.
                            .Item("SEPD").Total += mSeptimo
                        End If
                        .Item("20C").Exento = 0
                        .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

End Class
