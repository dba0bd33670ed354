' Computes the perception and day-based deduction amounts of a payroll run, with one public
' function per concept key. Each function reads and writes entries of the shared mCONCEPTOS
' collection by key. When a concept was captured, Cap1 is mostly a day count multiplied by the
' worker's SueldoDiario and copied into a companion day-count concept, while Cap2 or Cap3 are
' mostly used as direct amounts. When it was not captured, the day count is read back from that
' companion concept. Salary, fee and commission functions also add their Total into PGR1, and p_01
' and p_02 both write DNOM, so call order matters. No function assigns a return value, and errors
' are shown in a message box and swallowed.
Option Strict Off
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_OBMEVAN
        Implements I_FORMULARIO

        Public Sub New()
        End Sub

        Private OPERACION As String

        ''' <summary>
        ''' Sets concept 01 from the first source that applies: captured values, then a captured
        ''' DVIG day count, then a period-based day count that may be replaced by the worker's
        ''' vig_sueldo_diario. The result is then added to PGR1. modo matters only in that last
        ''' case, where "N" allows the replacement. mANUALES, mSALDOS and mTIEMPoEXTRA are not read.
        ''' </summary>
        Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
             ByVal modo As String) As Object

            Try

                ' Inside the three nested With blocks a leading dot binds to the innermost one,
                ' mCONCEPTOS, so every .Item below is a concept lookup. The worker and the period
                ' are always reached by name.
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            ' Within a capture, Cap1, Cap2 and Cap3 are tested in that order and
                            ' the first usable one decides the Total. The others are ignored even
                            ' if they are nonzero.
                            If .Item("01").Capturado = True Then
                                If .Item("01").Cap1 <> 0 Then
                                    ' DNOM is overwritten here, not added to. p_02_SeptimoDia adds
                                    ' its own captured days to DNOM with +=, so if it ran before
                                    ' this function those days would be lost.
                                    .Item("DNOM").Total = .Item("01").Cap1
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                ElseIf .Item("01").Cap2 <> 0 Then
                                    .Item("01").Total = .Item("01").Cap2
                                ' Cap3 must be positive, unlike the <> 0 tests above it, so a
                                ' negative Cap3 falls through to a zero Total. The rate is
                                ' SueldoDiario * 7 / 48: with 480 that is 70 per unit, so Cap3 =
                                ' 10 gives 700.
                                ElseIf .Item("01").Cap3 > 0 Then
                                    Dim gVar_Sueldo_Diario As Double
                                    gVar_Sueldo_Diario = mTRABAJADOR.SueldoDiario * 7 / 48
                                    .Item("01").Total = gVar_Sueldo_Diario * .Item("01").Cap3
                                Else
                                    .Item("01").Total = 0
                                End If
                            ' When 01 is not captured but DVIG is, DVIG's Total becomes the day
                            ' count. For example, 5 days at a SueldoDiario of 300 give Cap1 = 5
                            ' and Total = 1500.
                            ElseIf .Item("DVIG").Capturado = True Then '21/11/2017

                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                            Else

                                ' And does not short-circuit, so Categoria.Trim is evaluated even
                                ' when Dias is not 7. A 7-day SEMANAL period gets 7 days whatever
                                ' DVIG holds. p_02_SeptimoDia uses the same test to zero its own
                                ' Total.
                                If (mPERIODO.Dias = 7 And mPERIODO.Categoria.Trim = "SEMANAL") Then
                                    .Item("01").Cap1 = 7
                                Else
                                    .Item("01").Cap1 = .Item("DVIG").Total
                                End If


                                ' LoadKardexBasico runs on every uncaptured pass, whatever modo
                                ' is, and always before the check on the next line.
                                mTRABAJADOR.LoadKardexBasico()

                                ' Both sides of And are evaluated, so
                                ' GetValidaSueldosVigenciaMovimiento is called even when modo is
                                ' not "N". The Total comes from vig_sueldo_diario only when that
                                ' call returns True and modo is "N".
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    ' Total is taken from vig_sueldo_diario as read right after
                                    ' the call above, without multiplying by Cap1. The Cap1 set
                                    ' earlier stays only as the recorded day count.
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario


                                Else
                                    ' Otherwise the Total is days times daily salary: Cap1 = 7
                                    ' with SueldoDiario = 300 gives 2100.
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                End If

                            End If

                            ' Exento is fixed at 0, so Gravado equals Total for this concept.
                            .Item("01").Exento = 0
                            .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                            ' PGR1 is accumulated with += and nothing in this file resets it.
                            ' Calling this function twice for the same worker therefore counts the
                            ' salary twice.
                            .Item("PGR1").Total += .Item("01").Total
                        End With
                    End With
                End With
            Catch ex As Exception
                ' An error is only displayed. The steps after the failing one, including the PGR1
                ' addition, are skipped, and the function still returns Nothing.
                System.Windows.Forms.MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Uses a captured Cap1 as the fee amount, and otherwise the worker's SueldoMensual. No day
        ''' count or period data is involved, and the amount is added to PGR1.
        ''' </summary>
        Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS
                    If .Item("01A").Capturado = True Then

                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If
                    .Item("PGR1").Total += .Item("01A").Total
                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_01A_Honorarios : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Only a captured Cap1 sets the Total. When the concept is not captured, Total keeps
        ''' whatever value it already held, and that value is still added to PGR1 and copied into
        ''' Gravado.
        ''' </summary>
        Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS
                    If .Item("01B").Capturado = True Then
                        .Item("01B").Total = .Item("01B").Cap1
                    End If
                    .Item("PGR1").Total += .Item("01B").Total
                    .Item("01B").Exento = 0
                    .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Computes concept 02 from captured values or, when not captured, from the SEPD entry.
        ''' Unlike the salary concepts, it is never added to PGR1.
        ''' </summary>
        Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            ' With mPERIODO changes nothing in the body, because every member below is reached
            ' through OCONCEPTO, mCONCEPTOS or mPERIODO by name.
            With mPERIODO
                Dim OCONCEPTO As CLS_CONCEPTO
                Try
                    OCONCEPTO = mCONCEPTOS.Item("02")

                    If OCONCEPTO.Capturado = True Then
                        If OCONCEPTO.Cap1 <> 0 Then
                            OCONCEPTO.Total = OCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                            ' Captured days are added to DNOM after p_01_Sueldo has set it. They
                            ' are also stored in SEPD.Total, which is where the uncaptured branch
                            ' below reads them when PagoVigencia is not "NO".
                            mCONCEPTOS.Item("DNOM").Total += OCONCEPTO.Cap1
                            mCONCEPTOS.Item("SEPD").Total = OCONCEPTO.Cap1
                        ElseIf OCONCEPTO.Cap2 <> 0 Then
                            OCONCEPTO.Total = OCONCEPTO.Cap2
                        ElseIf OCONCEPTO.Cap3 <> 0 Then
                            OCONCEPTO.Total = OCONCEPTO.Cap3
                        Else
                            OCONCEPTO.Total = 0
                        End If
                    Else
                        ' Only the exact value "NO" takes the SEPD.Cap1 branch. Any other
                        ' PagoVigencia value reads SEPD.Total instead.
                        If gPARAMS02.PagoVigencia = "NO" Then ' NO paga en vigencia xq ya se pago en la nomina
                            OCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                        Else ' SI paga en vigencia la nomina xq no se pago en el periodo
                            OCONCEPTO.Cap1 = mCONCEPTOS.Item("SEPD").Total

                        End If

                        ' Mirrors the test in p_01_Sueldo, which pays 7 days for such a period. In
                        ' that case Total here is 0, though Cap1 still holds the day count.
                        ' Otherwise 2 days at 350 give 700.
                        If (mPERIODO.Dias = 7 And mPERIODO.Categoria.Trim = "SEMANAL") Then
                            OCONCEPTO.Total = 0
                        Else
                            OCONCEPTO.Total = OCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                        End If

                    End If
                    mCONCEPTOS.Item("02").Exento = 0
                    mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
                End Try
            End With
        End Function

        ''' <summary>
        ''' This is the deduction pattern shared with 02B to 02H and 02J. Captured Cap1 days are
        ''' stored in a day-count concept, DIASF here, and charged at SueldoDiario each as a
        ''' negative amount. Cap2 or Cap3 are direct amounts. When the concept is not captured, the
        ''' days come back from the day-count concept.
        ''' </summary>
        Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
              ByVal mPERIODO As CLS_PERIODO,
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02A")
                    If .Capturado = True Then
                        If .Cap1 <> 0 Then
                            ' DIASF is overwritten only when Cap1 is used, so with Cap2 or Cap3 it
                            ' keeps whatever it held before.
                            mCONCEPTOS.Item("DIASF").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                        ' This is the only deduction here that forces a direct amount negative: a
                        ' captured Cap2 = 250 becomes -250. The similar functions below keep Cap2
                        ' or Cap3 with the sign they were captured with.
                        If .Total > 0 Then .Total = .Total * -1
                    Else
                        ' Not captured: 2 days in DIASF with a SueldoDiario of 300 give Cap1 = 2
                        ' and Total = -600.
                        .Cap1 = mCONCEPTOS.Item("DIASF").Total
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same pattern as p_02A_FaltaInjust, with DINCAP as the day-count concept. A captured Cap2
        ''' or Cap3 is used with its own sign.
        ''' </summary>
        Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02B")
                    If .Capturado = True Then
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
                        .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                        .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_02B_IncapEG : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same pattern as p_02A_FaltaInjust, with DIASM as the day-count concept. A captured Cap2
        ''' or Cap3 keeps its own sign.
        ''' </summary>
        Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02C")
                    If .Capturado = True Then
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
                System.Windows.Forms.MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same pattern as p_02A_FaltaInjust, with DIAST as the day-count concept. A captured Cap2
        ''' or Cap3 keeps its own sign.
        ''' </summary>
        Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02D")
                    If .Capturado = True Then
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
                System.Windows.Forms.MessageBox.Show("p_02D_IncapRT : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same pattern as p_02A_FaltaInjust, with DIASO as the day-count concept. A captured Cap2
        ''' or Cap3 keeps its own sign.
        ''' </summary>
        Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02E")
                    If .Capturado = True Then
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
                System.Windows.Forms.MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same pattern as p_02A_FaltaInjust, with DIASP as the day-count concept. A captured Cap2
        ''' or Cap3 keeps its own sign.
        ''' </summary>
        Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02F")
                    If .Capturado = True Then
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
                System.Windows.Forms.MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Unlike the other deductions, all three captured values are added together. Cap1 is
        ''' charged at the full daily rate, Cap2 at SueldoDiario / 8 each and Cap3 at SueldoDiario /
        ''' 8 / 60 each, all negative.
        ''' </summary>
        Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02G")
                    If .Capturado = True Then
                        ' DIASR is reset first, so a capture with Cap1 = 0 leaves it at 0 rather
                        ' than at an earlier count.
                        mCONCEPTOS.Item("DIASR").Total = 0
                        Dim importe1, importe2, importe3 As Double
                        importe1 = 0 ' VARIABLE PARA DIAS
                        importe2 = 0 ' VARIABLE PARA HORAS
                        importe3 = 0 ' VARIABLE PARA MINUTOS
                        If .Cap1 <> 0 Then
                            mCONCEPTOS.Item("DIASR").Total = .Cap1
                            importe1 = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                        End If
                        If .Cap2 <> 0 Then
                            importe2 = .Cap2 * (mTRABAJADOR.SueldoDiario / 8) * -1
                        End If
                        If .Cap3 <> 0 Then
                            importe3 = .Cap3 * (mTRABAJADOR.SueldoDiario / 8 / 60) * -1
                        End If
                        ' With SueldoDiario = 400, Cap1 = 1, Cap2 = 2 and Cap3 = 30, the parts are
                        ' -400, -100 and -25, for a Total of -525. A capture with all three at
                        ' zero gives 0.
                        .Total = importe1 + importe2 + importe3

                    Else
                        ' Not captured: only the DIASR day count is charged. Values left in Cap2
                        ' and Cap3 play no part.
                        .Cap1 = mCONCEPTOS.Item("DIASR").Total
                        .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_02G_Retardos : " & ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Same pattern as p_02A_FaltaInjust, with DIASS as the day-count concept. A captured Cap2
        ''' or Cap3 keeps its own sign.
        ''' </summary>
        Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
          ByVal mPERIODO As CLS_PERIODO,
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02H")
                    If .Capturado = True Then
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
                System.Windows.Forms.MessageBox.Show("p_02H_Suspendido : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Same selection as the deductions but without negation, with DIASC as the day-count
        ''' concept. For example, 2 captured days at 300 give +600.
        ''' </summary>
        Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02I") ' 08/02/2018 se quitó que se multiplicara por -1
                    If .Capturado = True Then
                        ' Captured days and days taken from DIASC both give a positive
                        ' total.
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
                System.Windows.Forms.MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured Cap1 is taken as the amount itself, not as days. When not captured, DPXP
        ''' supplies the days, paid at SueldoDiario: 5 days at 300 give 1500.
        ''' </summary>
        Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
            ByVal mPERIODO As CLS_PERIODO,
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02P") ' 08/02/2018 se quito que se multiplicara por -1
                    If .Capturado = True Then
                        .Total = .Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("DPXP").Total
                        .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured Cap1 is the amount itself. When not captured, DMAT supplies the days, paid
        ''' positively at SueldoDiario each.
        ''' </summary>
        Public Function p_02Q_PermisoMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02Q") ' 08/02/2018 se quito que se multiplicara por -1
                    If .Capturado = True Then
                        .Total = .Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("DMAT").Total
                        .Total = mCONCEPTOS.Item("DMAT").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_02Q_PermisoMatrimonio : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' A captured Cap1 is the amount itself. When not captured, DDEF supplies the days, paid
        ''' positively at SueldoDiario each.
        ''' </summary>
        Public Function p_02S_PermisoDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02S") ' 08/02/2018 se quito que se multiplicara por -1
                    If .Capturado = True Then
                        .Total = .Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("DDEF").Total
                        .Total = mCONCEPTOS.Item("DDEF").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_02S_PermisoDefunsion : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Only a captured Cap1 is used, as a count charged at SueldoDiario / 8 each: Cap1 = 3 with
        ''' SueldoDiario = 400 gives -150. When not captured, Total is left as it was and Gravado is
        ''' copied from it.
        ''' </summary>
        Public Function p_02T_Permiso_Por_Horas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
           ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


            Try
                With mCONCEPTOS
                    If .Item("02T").Capturado = True Then
                        .Item("02T").Total = ((mTRABAJADOR.SueldoDiario / 8) * .Item("02T").Cap1) * -1
                    End If
                    .Item("02T").Exento = 0
                    .Item("02T").Gravado = .Item("02T").Total - .Item("02T").Exento
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("p_02T_Permiso_Por_Horas : " & ex.Message)
            End Try



        End Function

        ''' <summary>
        ''' Same pattern as p_02A_FaltaInjust, with DIASX as the day-count concept. A captured Cap2
        ''' or Cap3 keeps its own sign.
        ''' </summary>
        Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS.Item("02J")
                    If .Capturado = True Then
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
                System.Windows.Forms.MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Ignores Capturado: the first nonzero of Cap1, Cap2 and Cap3 becomes the Total. With all
        ''' three at zero, Total keeps its prior value. Either way the Total is added to PGR1, so
        ''' repeated calls count it again.
        ''' </summary>
        Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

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
                System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
            End Try

        End Function


    End Class

End Namespace
