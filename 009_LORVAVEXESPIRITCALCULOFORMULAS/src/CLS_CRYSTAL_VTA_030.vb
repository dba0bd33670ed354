' Computes the perception payroll concepts for one worker by reading and writing items of a shared
' concept collection keyed by concept code: salary, fees, seventh day, absence and leave
' adjustments, commissions and extra rooms. Each method chooses between a manually captured value
' (Capturado with Cap1, Cap2 or Cap3) and a derived one, usually a day count from a helper concept
' multiplied by the worker's SueldoDiario. Each then sets Exento to 0 and Gravado equal to Total.
' Several methods write helper concepts such as DNOM, SEPD or the day counters that later steps
' read, and some accumulate into PGR1, so the calling order matters. Errors are shown in a message
' box and swallowed, which leaves the collection partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO
#Region " MANEJO DE LAS PROPIEDADES DE LA CLASE "

    Private OPERACION As String


#End Region


#Region " CONCEPTOS DE PERCEPCIONES "

    ''' <summary>
    ''' Sets the salary total. When captured, Cap1 is a day count, which also overwrites DNOM.Total
    ''' and is priced at SueldoDiario, while Cap2 is a direct amount. When not captured, the days
    ''' come from DVIG.Total. Example: SueldoDiario 350 and Cap1 15 give Total 5250 and DNOM 15.
    ''' Results live only in the collection, and the function returns Nothing.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Dim T = mTRABAJADOR
        Dim CC = mCONCEPTOS
        Try
            With CC
                If .Item("01").Capturado Then
                    If .Item("01").Cap1 <> 0 Then
                        ' This is an assignment, not an addition. p_02_SeptimoDia adds its own
                        ' days to DNOM, so calling it before this method would lose those days.
                        .Item("DNOM").Total = .Item("01").Cap1
                        .Item("01").Total = (T.SueldoDiario * .Item("01").Cap1)
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                ElseIf CC.Item("DVIG").Capturado Then
                    .Item("01").Cap1 = .Item("DVIG").Total
                    .Item("01").Total = (T.SueldoDiario * .Item("01").Cap1)
                Else
                    .Item("01").Cap1 = .Item("DVIG").Total
                    .Item("01").Total = (T.SueldoDiario * .Item("01").Cap1)
                End If

                ' Salary carries no exempt part, so Gravado always ends equal to Total.
                .Item("01").Exento = 0

                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                ' PGR1 is only added to here and never reset, so it must start cleared, and
                ' running this method twice for the same worker counts the salary twice.
                .Item("PGR1").Total += .Item("01").Total
            End With
        Catch Ex As System.Exception
            ' Any exception is only shown to the user. The method then returns normally, and items
            ' already written keep their new values.
            System.Windows.Forms.MessageBox.Show("p_01_SUELDO_ : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured: Cap1 is the amount itself. Otherwise the worker's monthly salary becomes the total
    ''' rather than a multiple of the daily wage; for example, SueldoMensual 12000 gives Total
    ''' 12000, which is added to PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                ' PGR1 is increased before Exento and Gravado are set. Neither of those feeds
                ' PGR1, so the order does not affect the sum.
                .Item("PGR1").Total += .Item("01A").Total

                .Item("01A").Exento = 0

                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_01A_Honorarios : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total. When not captured, Total keeps whatever value the item
    ''' already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                .Item("PGR1").Total += .Item("01B").Total

                .Item("01B").Exento = 0

                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_01B_HonorariosAsimilables : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay. A captured Cap1 is a day count priced at SueldoDiario and is also published
    ''' to DNOM and SEPD; Cap2 or Cap3 is a direct amount. Unlike the salary concepts, this total is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then   'El Septimo Dia es POR DIA
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        ' DNOM accumulates paid days, so this addition relies on p_01_Sueldo
                        ' having already assigned its value.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1            'METER EL VALOR PARA PREGUNTAR EN OTROS CONCEPTOS
                    ElseIf .Cap2 <> 0 Then   'El septimo dia es POR VALOR
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    'Vemos si los dias se toman del mes o el historial de la vigencia
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Example: 1 day with SueldoDiario 400 gives Total 400.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS.Item("02").Exento = 0

                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02_SeptimoDia : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unjustified absences are a deduction, so day-based totals are negated: 2 days at
    ''' SueldoDiario 300 give Total -600. Cap2 and Cap3 are stored as entered without that sign
    ''' change, so their sign is whatever was captured. Nothing is added to PGR1.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured day count is stored in DIASF, the same counter the derived
                        ' path below reads.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1

                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Not captured: the absence days come from DIASF.Total and are copied into
                    ' Cap1, so the item shows the days applied.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    ' Both branches compute the same negated product, so the 15-day threshold does
                    ' not change the total: 15 days at 300 give -4500, and 14 give -4200.
                    If (mCONCEPTOS.Item("DIASF").Total >= 15) Then

                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1

                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                End If
                ' Deductions also report no exempt part, so Gravado is negative whenever Total is.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02A_FaltaInjust : " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' General-illness incapacity follows the same pattern as unjustified absences, with DINCAP as
    ''' the counter shared by the captured and derived paths. For example, 3 days at 250 give -750.
    ''' Cap2 and Cap3 are not negated, and nothing is added to PGR1.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02B_IncapEG : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity incapacity uses the same captured-or-derived pattern with DIASM as the day
    ''' counter. Day-based totals are negated, so 7 days at 300 give -2100, while Cap2 and Cap3 pass
    ''' through unchanged.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02C_IncapMaternidad : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Work-risk incapacity uses the same pattern with DIAST as the day counter. The day count is
    ''' negated and priced at SueldoDiario, so 4 days at 200 give -800.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento


            End With

        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02D_IncapRT : " & Ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' This permit is handled like the incapacity concepts, with DIASO as the day counter. Days are
    ''' priced at SueldoDiario and negated, while direct amounts in Cap2 or Cap3 keep their captured
    ''' sign.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento


            End With

        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02E_PermisoSolidario : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses DIASP as the day counter. A captured Cap1 is written there, and the derived path reads
    ''' it back; either way, the days are priced at SueldoDiario and negated.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'AQUI VA LO RELATIVO A PERMISOS SIN SUELDO
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02F_PermisoSSueldo : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is multiplied by SueldoDiario, so late arrivals are counted in day units here, not
    ''' minutes or hours; 0.5 at 300 gives -150. DIASR is the counter shared by both paths.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02G_Retardos : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Suspension days use DIASS as the counter, with the same negated day-times-wage result. Cap2
    ''' and Cap3 are direct amounts taken as captured.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'AQUI VA LO RELATIVO A SUSPENDIDOS
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02H_Suspendido : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paid leave is the only absence-style concept in this group whose day-based total stays
    ''' positive: 2 days at 300 give +600. DIASC is the day counter, and Cap2 or Cap3 are direct
    ''' amounts.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1

                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02I_PermisoCSueldo : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Here a captured Cap1 is taken as the amount itself, not as days, and Cap2 and Cap3 are
    ''' ignored. By contrast, the derived path multiplies DPXP.Total days by SueldoDiario, so 5 days
    ''' at 300 give 1500. No counter is written back on capture.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02P_PermisoPaternidad : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses DIASX as the day counter shared between the captured and derived paths. Day-based
    ''' totals are negated, so 3 days at 250 give -750, while Cap2 and Cap3 pass through as
    ''' captured.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'FALTAS EN VACACIONES
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento


            End With

        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_02J_DescansoXVac : " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions ignore Capturado: the first nonzero of Cap1, Cap2 and Cap3 becomes the total, so
    ''' Cap1 0 and Cap2 800 give 800. When all three are zero, the previous Total is kept and still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_03_COMISIONES_() : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extra rooms, either captured as a quantity and rate or looked up through
    ''' CLS_CALCULO.CalculoCuartosExtras for the worker's company and key over the period dates. The
    ''' total is added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim DtCalculo As New DataTable
        Try
            With mCONCEPTOS

                Dim drCalculo As DataRow
                Dim CUARTOS_MONTO As Double = 0
                Dim CUARTOS_CANTIDAD As Integer = 0
                ' Resetting first means a lookup that returns Nothing adds 0 to PGR1 instead of a
                ' stale amount.
                .Item("04").Total = 0

                If .Item("04").Capturado Then
                    ' Captured: Cap1 rooms at the per-room rate gPARAMS02.CuartosExtras, plus Cap2
                    ' as an extra amount. Three rooms at 150 plus 50 give 500.
                    .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                    .Item("04").Total += .Item("04").Cap2
                Else
                    '====REALIZA EL CALCULO, YA SEA DE COMPENSACION O POR EL NUMERO DE DIAS DEL PERIODO
                    DtCalculo = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, _
                                                                mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, _
                                                                gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    ' If the lookup returns Nothing, Cap1 keeps its previous value and Total stays
                    ' 0. A table with no rows sets both Cap1 and Total to 0.
                    If DtCalculo IsNot Nothing Then
                        If DtCalculo.Rows.Count > 0 Then
                            drCalculo = DtCalculo.Rows(0)
                            ' Only the first row is read, and DBNull in COSTO_TOTAL or
                            ' TOTAL_CUARTOS becomes 0. IIf evaluates both arguments, but only the
                            ' chosen value is assigned.
                            CUARTOS_MONTO = IIf(IsDBNull(drCalculo("COSTO_TOTAL")) = False, drCalculo("COSTO_TOTAL"), 0)
                            CUARTOS_CANTIDAD = IIf(IsDBNull(drCalculo("TOTAL_CUARTOS")) = False, drCalculo("TOTAL_CUARTOS"), 0)
                        End If

                        ' Cap1 receives the room count, so the derived quantity is shown next to
                        ' the amount, just as in the captured case.
                        .Item("04").Cap1 = CUARTOS_CANTIDAD
                        .Item("04").Total = CUARTOS_MONTO
                    End If
                End If

                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch Ex As System.Exception
            System.Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & Ex.Message)
        End Try
    End Function


#End Region


End Class
