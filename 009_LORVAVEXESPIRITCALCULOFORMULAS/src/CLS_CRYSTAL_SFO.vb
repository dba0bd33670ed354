' Computes payroll concept amounts for one worker and one period by writing Cap1, Total, Exento
' and Gravado on entries of a concept collection keyed by code. Most functions pick a path by
' Capturado: a captured Cap1 is read as a day count and priced at the worker's daily wage, while
' Cap2 or Cap3 are taken as ready amounts. When nothing was captured, the day count comes from a
' companion concept in the same collection. Sueldo, Honorarios, HonorariosAsimilables, Comisiones
' and CuartosExtras add their totals into PGR1, so PGR1 must be read only after they run. Every
' function catches its own exceptions, shows the message and returns Nothing.
Imports LORVAVEX.ESPIRIT.CALCULO

Imports System.Windows.Forms

Imports ERNOM01, EspTools, System.Data.SqlClient
Imports Minetra.ORACLEHelper

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    Private OPERACION As String 'UNO es para kardex y cero pre calculo

#Region "CONCEPTOS_SFO"

    ''' <summary>
    ''' Three paths set concept 01. If it was captured, a nonzero Cap1 is a day count: for example,
    ''' 15 days at a SueldoDiario of 500 gives 7500, and DNOM.Total is set to 15. If Cap1 is zero, a
    ''' nonzero Cap2 is a direct amount, and otherwise the total is 0. If DVIG was captured, its
    ''' Total supplies the days. In every other case the days come from DVIG as well, but a vigencia
    ''' check with modo "N" can replace the product with a wage taken from the worker object.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String) As Object

        Try


            With mCONCEPTOS

                If .Item("01").Capturado Then
                    If .Item("01").Cap1 <> 0 Then
                        ' DNOM is assigned here, not added to, while p_02_SeptimoDia adds its days
                        ' to DNOM with +=. If this function ran after p_02_SeptimoDia, the
                        ' seventh-day days would be overwritten.
                        .Item("DNOM").Total = .Item("01").Cap1
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                ' DVIG is consulted only when 01 itself was not captured, so a captured 01 always
                ' wins over a captured DVIG.
                ElseIf .Item("DVIG").Capturado Then
                    .Item("01").Cap1 = .Item("DVIG").Total
                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                Else
                    'Obtiene los sueldos
                    'Si hay vigencia de sueldo ejecuta esta instruccion de codigo
                    .Item("01").Cap1 = .Item("DVIG").Total
                    ' This runs only on the non-captured path and comes before the vigencia check
                    ' and the movement call, both of which are made on the same worker object.
                    mTRABAJADOR.LoadKardexBasico()

                    ' VB's And does not short-circuit, so GetValidaSueldosVigenciaMovimiento is
                    ' called even when modo is not "N". The vigencia path is taken only when both
                    ' the check is true and modo is exactly "N".
                    If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                        '----->Implementación de sueldos vigencia con mivimientos SFO 2015 O 2016
                        mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                        ' After the movement call, vig_sueldo_diario is taken as the whole total
                        ' without being multiplied by Cap1, unlike every other path in this
                        ' function.
                        .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                    Else
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    End If


                End If

                ' With Exento at 0, Gravado always equals Total. The same pattern closes every
                ' function in this region.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                ' PGR1 is accumulated with +=, and nothing here resets it. Running the function
                ' twice on the same collection adds the salary twice.
                .Item("PGR1").Total += .Item("01").Total
            End With

        Catch ex As Exception
            ' A failure, such as a missing key in the collection, leaves any fields already
            ' written in place. The error appears only in a message box, and the caller still
            ' receives Nothing.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 01A takes captured Cap1 as the full amount and is not priced per day. When 01A is
    ''' not captured, it takes the worker's SueldoMensual as is. Cap2 is not consulted, so a capture
    ''' with Cap1 at 0 yields a total of 0.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Total changes only when 01B is captured. Otherwise the Total the entry already holds is kept
    ''' and is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When concept 02 is captured, a nonzero Cap1 is a day count: it is priced at SueldoDaily
    ''' wage, added to DNOM and stored as SEPD.Total. Otherwise Cap2 or Cap3 is used as an amount,
    ''' in that order. Unlike 01, this total is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02")   '2010
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When 02 is not captured, PagoVigencia decides the source of the days: "NO"
                    ' reads SEPD.Cap1, and any other value reads SEPD.Total. For example, with
                    ' SEPD.Total at 2 and a daily wage of 300, the total is 600.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If


                ' These lines address the same entry as the With target, through the collection.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02A is computed as a negative amount. A captured Cap1 of 3 days at a daily wage of
    ''' 400 sets DIASF.Total to 3 and gives a Total of -1200. Captured Cap2 or Cap3 amounts are
    ''' stored with the sign they were entered with.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            '19/03/2013
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' .Cap1 Te muestra la captura
                        mCONCEPTOS.Item("DIASF").Total = .Cap1

                        ' .Total Es el pago 
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When 02A is not captured, the day count is read back from DIASF.Total, which
                    ' is also mirrored into Cap1 so that the entry shows the days used.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This follows the same negative day-pricing pattern as p_02A_FaltaInjust, with DINCAP as the
    ''' companion day count. A captured Cap1 writes DINCAP.Total, and a non-captured run reads it
    ''' back.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' With no capture, DINCAP.Total supplies the days. If DINCAP is 0, the Total
                    ' is 0.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This uses the negative day-pricing pattern, with DIASM as the companion day count. For
    ''' example, 5 captured days at a daily wage of 200 give -1000 and set DIASM.Total to 5.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This uses the negative day-pricing pattern, with DIAST as the companion day count that a
    ''' capture writes and a non-captured run reads.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This uses the negative day-pricing pattern, with DIASO as the companion day count. Captured
    ''' Cap2 or Cap3 amounts are kept unsigned, as entered.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the negative day-pricing pattern, with DIASP as the companion day count that a
    ''' capture writes and a non-captured run reads.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02F")
                If .Capturado Then


                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This uses the negative day-pricing pattern, with DIASR holding the count. The count is
    ''' priced at a full SueldoDiario per unit, so 2 units at a daily wage of 350 give -700.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02G")
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This uses the negative day-pricing pattern, with DIASS as the companion day count that a
    ''' capture writes and a non-captured run reads.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This is the same pattern as the other day concepts, with DIASC as the day count, except that
    ''' the total is positive. For example, 2 days at a daily wage of 300 give 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other day concepts, a captured Cap1 for 02P is taken as a ready amount, not as
    ''' days, and Cap2 or Cap3 are ignored. When 02P is not captured, DPXP.Total days are priced
    ''' positively at the daily wage.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This uses the negative day-pricing pattern, with DIASX as the companion day count that a
    ''' capture writes and a non-captured run reads.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Capturado is not checked for concept 03. The first nonzero of Cap1, Cap2 and Cap3 becomes
    ''' the amount. If all three are zero, Total keeps its previous value, which is still added to
    ''' PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS

                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 04 is computed in one of two ways. When it is captured, Cap1 is a count priced at
    ''' gPARAMS02.CuartosExtras, plus Cap2 as an extra amount: for example, 4 × 150 + 100 = 700.
    ''' When it is not captured, the count and cost come from CLS_CALCULO.CalculoCuartosExtras for
    ''' the worker's company and key over the period's date range.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim dt As New DataTable
        Try
            With mCONCEPTOS

                Dim dr_ As DataRow
                Dim total_monto As Double = 0
                Dim total_cuartos As Integer = 0

                ' Total is reset before either path runs, so if the query returns Nothing, the
                ' amount added to PGR1 is 0 and Cap1 keeps its previous value.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    dt = CLS_CALCULO.CalculoCuartosExtras( _
                        mTRABAJADOR.ClaveCompania.Trim, _
                        mTRABAJADOR.Clave.Trim, _
                        mPERIODO.FechaInicial, _
                        mPERIODO.FechaFinal, _
                        gPARAMS02.CuartosExtras, _
                        gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    If dt IsNot Nothing Then
                        If dt.Rows.Count > 0 Then
                            dr_ = dt.Rows(0)
                            ' Only the first row is read. DBNull columns fall back to 0, and IIf
                            ' evaluates both branches, which is harmless here because reading a
                            ' DBNull field does not throw.
                            total_monto = IIf(Not IsDBNull(dr_("COSTO_TOTAL")), dr_("COSTO_TOTAL"), 0)
                            ' The Object value is converted implicitly to Integer, so a fractional
                            ' count is rounded the way CInt rounds, not truncated.
                            total_cuartos = IIf(Not IsDBNull(dr_("TOTAL_CUARTOS")), dr_("TOTAL_CUARTOS"), 0)
                        End If
                        ' When the table has no rows, both Cap1 and Total are set to 0,
                        ' overwriting any earlier count.
                        .Item("04").Cap1 = total_cuartos
                        .Item("04").Total = total_monto
                    End If
                End If

                ' PGR1 receives the Total from whichever path ran, including the 0 left by the
                ' reset.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

  
#End Region

End Class
