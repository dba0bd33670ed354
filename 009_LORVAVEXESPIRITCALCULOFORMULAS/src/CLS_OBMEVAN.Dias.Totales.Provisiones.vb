' Computes per-worker day counts and the amounts derived from them by reading and writing entries
' of a shared concept collection keyed by short codes, each with a captured value (Cap1), a
' Capturado flag and a computed Total. Most methods give a captured value priority over a computed
' one, and otherwise derive the Total from worker properties, period data, global parameters in
' gPARAMS02 and other concepts' Totals. The methods depend on one another through those Totals:
' DVIG reads DVAC, SEPD reads DVIG and DVAC, DNOM reads DVIG, DVAC and SEPD, and the provision
' methods read DNOM, DPEND, DAUS and DINCAP, so each reads whatever its inputs hold when it runs.
' Errors are caught and shown in a message box instead of being raised, and every function returns
' Nothing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the DNOM Total. A captured DNOM wins and is also copied into DVIG. Otherwise the result
    ''' comes from worked days minus vacation days, plus SEPD, with weekly caps, a zero floor and a
    ''' deduction for vacation-absence rows found in gdtVACACIONESPERANT. The final DNOM is then
    ''' added into DIASPA.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim CAP_PERIODO As CLS_PERIODO = mPERIODO
                Dim CAP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim lDIASNOVIGENCIA, lDIASANUALVIG, lDIASNOMINAVIG As Double
                lDIASNOVIGENCIA = 0
                lDIASANUALVIG = 0
                lDIASNOMINAVIG = 0

                Dim lfechaini As DateTime
                Dim lfechafin As DateTime
                Dim str As String
                Dim liDias As Integer = 0
                ' Parameter value "A" measures the vacation deduction over the period's cut-off
                ' dates; any other value uses the ordinary period dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    lfechaini = mPERIODO.FechaCorteInicial
                    lfechafin = mPERIODO.FechaCorteFinal
                Else
                    lfechaini = mPERIODO.FechaInicial
                    lfechafin = mPERIODO.FechaFinal
                End If


                ' A last movement date that falls inside the window moves the start forward, so
                ' vacation rows dated before that movement are not counted.
                If .FechaUltimoMov >= lfechaini And .FechaUltimoMov <= lfechafin Then
                    lfechaini = .FechaUltimoMov
                End If
                ' Single quotes in the worker key are doubled so the key stays one string literal
                ' in the DataTable filter; the dates are formatted as day/month/year text to match
                ' the fecha column; only rows with absence key 'V' are counted.
                str = "(CLAVE_TRABAJADOR = '" & .Clave.Trim.Replace("'", "''") & "') and (fecha >= '" & Format(lfechaini, "dd/MM/yyyy") _
                    & "' and fecha <='" & Format(lfechafin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                liDias = gdtVACACIONESPERANT.Select(str).Length


                ' A captured DNOM skips every computation below, including the zero floor and the
                ' DIASPA accumulation.
                If CAP_CONCEPTOS.Item("DNOM").Capturado Then
                    CAP_CONCEPTOS.Item("DNOM").Total = CAP_CONCEPTOS.Item("DNOM").Cap1
                    CAP_CONCEPTOS.Item("DVIG").Total = CAP_CONCEPTOS.Item("DNOM").Cap1
                Else
                    ' In this branch lDIASNOVIGENCIA and lDIASANUALVIG are still 0, so the result
                    ' is DiasTrabajados − DVAC.Cap1 + SEPD − liDias. Example: 15 worked, 2
                    ' vacation, SEPD 0 and 1 counted row give 12.
                    If gPARAMS02.PagoVigencia = "SI" Then
                        CAP_CONCEPTOS.Item("DNOM").Total = .DiasTrabajados - CAP_CONCEPTOS.Item("DVAC").Cap1
                        lDIASNOMINAVIG = CAP_CONCEPTOS.Item("DNOM").Total
                        CAP_CONCEPTOS.Item("DNOM").Total = lDIASNOMINAVIG - (lDIASNOVIGENCIA + lDIASANUALVIG) + CAP_CONCEPTOS.Item("SEPD").Total
                        CAP_CONCEPTOS.Item("DNOM").Total = CAP_CONCEPTOS.Item("DNOM").Total - liDias
                    Else
                        ' For categories starting with "S", a DVIG above 6 limits the base to 6
                        ' days plus SEPD; otherwise the base is the worked days plus SEPD.
                        If Mid(CAP_PERIODO.Categoria, 1, 1) = "S" And CAP_CONCEPTOS.Item("DVIG").Total > 6 Then
                            lDIASNOMINAVIG = 6 + CAP_CONCEPTOS.Item("SEPD").Total
                        Else
                            lDIASNOMINAVIG = .DiasTrabajados + CAP_CONCEPTOS.Item("SEPD").Total
                        End If
                        ' Vacation days (captured value) and DIASC are the days later subtracted
                        ' from the base.
                        lDIASNOVIGENCIA = CAP_CONCEPTOS.Item("DVAC").Cap1 + CAP_CONCEPTOS.Item("DIASC").Total
                        lDIASANUALVIG = _
                            CAP_CONCEPTOS.Item("DIASF").Total + CAP_CONCEPTOS.Item("DINCAP").Total + _
                                        CAP_CONCEPTOS.Item("DIASM").Total + _
                                        CAP_CONCEPTOS.Item("DIAST").Total + CAP_CONCEPTOS.Item("DIASO").Total + _
                                        CAP_CONCEPTOS.Item("DIASP").Total + _
                                        CAP_CONCEPTOS.Item("DIASR").Total + CAP_CONCEPTOS.Item("DIASS").Total


                        ' Example for a weekly period: DVIG 7, SEPD 1, DVAC.Cap1 1 and DIASC 0
                        ' give 6 + 1 − 1 = 6, which passes the 6-day cap unchanged.
                        CAP_CONCEPTOS.Item("DNOM").Total = lDIASNOMINAVIG - lDIASNOVIGENCIA
                        If Mid(CAP_PERIODO.Categoria, 1, 1) = "S" And CAP_CONCEPTOS.Item("DNOM").Total > 6 Then
                            CAP_CONCEPTOS.Item("DNOM").Total = 6
                        End If
                        If CAP_CONCEPTOS.Item("DNOM").Total < 0 Then
                            CAP_CONCEPTOS.Item("DNOM").Total = 0
                        End If
                        ' The absence Totals are copied into Cap1 so the Cap1 side of DAUS is
                        ' built from the same figures as the Total side.
                        CAP_CONCEPTOS.Item("DIASF").Cap1 = CAP_CONCEPTOS.Item("DIASF").Total
                        CAP_CONCEPTOS.Item("DINCAP").Cap1 = CAP_CONCEPTOS.Item("DINCAP").Total
                        CAP_CONCEPTOS.Item("DIASM").Cap1 = CAP_CONCEPTOS.Item("DIASM").Total
                        CAP_CONCEPTOS.Item("DIAST").Cap1 = CAP_CONCEPTOS.Item("DIAST").Total
                        CAP_CONCEPTOS.Item("DIASO").Cap1 = CAP_CONCEPTOS.Item("DIASO").Total
                        CAP_CONCEPTOS.Item("DIASP").Cap1 = CAP_CONCEPTOS.Item("DIASP").Total
                        CAP_CONCEPTOS.Item("DIASR").Cap1 = CAP_CONCEPTOS.Item("DIASR").Total
                        CAP_CONCEPTOS.Item("DIASS").Cap1 = CAP_CONCEPTOS.Item("DIASS").Total
                        ' The Cap1 sum leaves out DIASM and DIAST. The DAUS Total is first set
                        ' from the same six concepts and then recomputed below with all eight.
                        CAP_CONCEPTOS.Item("DAUS").Cap1 = _
                    CAP_CONCEPTOS.Item("DIASF").Cap1 + CAP_CONCEPTOS.Item("DIASO").Cap1 + _
                                CAP_CONCEPTOS.Item("DIASP").Cap1 + CAP_CONCEPTOS.Item("DIASR").Cap1 + _
                                CAP_CONCEPTOS.Item("DIASS").Cap1 + CAP_CONCEPTOS.Item("DINCAP").Cap1
                        CAP_CONCEPTOS.Item("DAUS").Total = _
                            CAP_CONCEPTOS.Item("DIASF").Total + CAP_CONCEPTOS.Item("DIASO").Total + _
                            CAP_CONCEPTOS.Item("DIASP").Total + CAP_CONCEPTOS.Item("DIASR").Total + _
                            CAP_CONCEPTOS.Item("DIASS").Total + CAP_CONCEPTOS.Item("DINCAP").Total

                        ' When DVIG was captured and PagoVigencia is "NO", DNOM takes DVIG's
                        ' Total, which replaces the capped value. The vacation-row deduction below
                        ' still applies.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            If CAP_CONCEPTOS.Item("DVIG").Capturado Then
                                CAP_CONCEPTOS.Item("DNOM").Total = CAP_CONCEPTOS.Item("DVIG").Total
                            End If
                        End If

                        CAP_CONCEPTOS.Item("DAUS").Total = _
                    CAP_CONCEPTOS.Item("DIASF").Total + CAP_CONCEPTOS.Item("DINCAP").Total + _
                            CAP_CONCEPTOS.Item("DIASM").Total + CAP_CONCEPTOS.Item("DIAST").Total + _
                            CAP_CONCEPTOS.Item("DIASO").Total + CAP_CONCEPTOS.Item("DIASP").Total + _
                            CAP_CONCEPTOS.Item("DIASR").Total + CAP_CONCEPTOS.Item("DIASS").Total

                        ' liDias is subtracted once on each non-captured path, so a day counted in
                        ' the vacation table lowers DNOM even if DVAC also covers it.
                        CAP_CONCEPTOS.Item("DNOM").Total = CAP_CONCEPTOS.Item("DNOM").Total - liDias
                    End If
                    ' Both non-captured paths end with the zero floor before DNOM is accumulated.
                    If CAP_CONCEPTOS.Item("DNOM").Total < 0 Then
                        CAP_CONCEPTOS.Item("DNOM").Total = 0
                    End If
                    ' DIASPA is added to, not assigned. Its Total therefore builds up across DNOM,
                    ' SEPD and SEPVA within the same collection.
                    CAP_CONCEPTOS.Item("DIASPA").Total += CAP_CONCEPTOS.Item("DNOM").Total

                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds into concept 49 the Totals of every concept of type "P" whose key, followed by a comma,
    ''' appears in the ConceptosPrevisionSocial list, then mirrors the result into EX49.
    ''' </summary>
    Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' DNOM plus DPEND is converted implicitly to Integer, so a fractional sum is
                ' rounded, not truncated.
                Dim ld49 As Integer = .Item("DNOM").Total + .Item("DPEND").Total
                ' Base rate is the daily UMA when concept 49 is marked "SI", else the minimum
                ' wage, multiplied by the day count and truncated to a whole amount.
                Dim ldp03 As Double = CDbl(Decimal.Truncate(CDbl(IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * ld49))
                Dim lstr As String
                For Each item As CLS_CONCEPTO In mCONCEPTOS
                    ' The trailing comma makes the lookup match a full list entry such as "P01,"
                    ' and not a bare prefix at the end of the list.
                    lstr = item.Clave.Trim & ","
                    ' InStr returns a position and the comparison returns a Boolean, which VB
                    ' treats as −1 for True. Position 5 And −1 gives 5, which is non-zero, while
                    ' any False gives 0, so both conditions must hold.
                    If (InStr(gPARAMS02.ConceptosPrevisionSocial, lstr) And item.TipoConcepto.Trim = "P") <> 0 Then
                        ' Uses += so any value already in concept 49 before this call is kept and
                        ' added to.
                        .Item("49").Total += item.Total
                    End If
                Next

                .Item("EX49").Total = .Item("49").Total
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC's Total from a non-zero captured value, or from the worker's DiasVacaciones when
    ''' that is positive. A captured zero, or a non-positive worker value, leaves the Total as it
    ''' was.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim CAP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CAP_CONCEPTOS.Item("DVAC").Capturado Then
                    If CAP_CONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                        CAP_CONCEPTOS.Item("DVAC").Total = CAP_CONCEPTOS.Item("DVAC").Cap1
                    End If
                Else
                    Dim lidias As Integer = .DiasVacaciones
                    If lidias > 0 Then
                        CAP_CONCEPTOS.Item("DVAC").Total = lidias
                    End If
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the DVIG Total: a captured value wins. Otherwise worked days are reduced by leave
    ''' concepts or absences depending on PagoVigencia, then capped, bumped, fixed at 15 or floored
    ''' by period category.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim CAP_PERIODO As CLS_PERIODO = mPERIODO
                Dim CAP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim lDIASANUALVIG, lDIASNOMINAVIG As Double
                lDIASANUALVIG = 0
                lDIASNOMINAVIG = 0
                If CAP_CONCEPTOS.Item("DVIG").Capturado Then
                    CAP_CONCEPTOS.Item("DVIG").Total = CAP_CONCEPTOS.Item("DVIG").Cap1
                Else

                    ' DVAC, DIASC, DPXP, DMAT and DDEF together are the days subtracted when
                    ' PagoVigencia is "NO".
                    lDIASANUALVIG = _
                        CAP_CONCEPTOS.Item("DVAC").Total + CAP_CONCEPTOS.Item("DIASC").Total + _
                       CAP_CONCEPTOS.Item("DPXP").Total + CAP_CONCEPTOS.Item("DMAT").Total + CAP_CONCEPTOS.Item("DDEF").Total
                    ' Sum of five absence concepts, used only to decide the 15-day case for "Q"
                    ' categories.
                    lDIASNOMINAVIG = _
                        CAP_CONCEPTOS.Item("DIASF").Total + CAP_CONCEPTOS.Item("DIASO").Total + _
                                    CAP_CONCEPTOS.Item("DIASP").Total + CAP_CONCEPTOS.Item("DIASR").Total + _
                                    CAP_CONCEPTOS.Item("DIASS").Total

                    If gPARAMS02.PagoVigencia = "SI" Then
                        ' With PagoVigencia "SI", absences are subtracted only for a worker whose
                        ' hire date falls inside the period. Otherwise all worked days count.
                        If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                            CAP_CONCEPTOS.Item("DVIG").Total = .DiasTrabajados - .DiasAusentismo

                        Else
                            CAP_CONCEPTOS.Item("DVIG").Total = .DiasTrabajados
                        End If

                    Else
                        CAP_CONCEPTOS.Item("DVIG").Total = .DiasTrabajados - lDIASANUALVIG
                    End If

                    ' The 6-day cap comes before the +1 below, so a 7-day "SEMANAL" period can end
                    ' at 7. Example: 7 worked days are capped to 6, then raised to 7.
                    If Mid(CAP_PERIODO.Categoria, 1, 1) = "S" And CAP_CONCEPTOS.Item("DVIG").Total > 6 Then
                        CAP_CONCEPTOS.Item("DVIG").Total = 6
                    End If

                    ' In this case SEPD sets itself to 0, so the extra day is counted here and not
                    ' as SEPD.
                    If CAP_PERIODO.Dias = 7 And CAP_PERIODO.Categoria.Trim = "SEMANAL" Then
                        CAP_CONCEPTOS.Item("DVIG").Total += 1

                    End If

                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' With PagoVigencia "NO", a category starting with "Q" whose five absence
                        ' concepts add up to 15 or more gets DVIG = 15, replacing the earlier
                        ' result.
                        If Mid(CAP_PERIODO.Categoria, 1, 1) = "Q" And lDIASNOMINAVIG >= 15 Then
                            CAP_CONCEPTOS.Item("DVIG").Total = 15
                        End If
                    End If

                    If CAP_CONCEPTOS.Item("DVIG").Total < 0 Then
                        CAP_CONCEPTOS.Item("DVIG").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD to one-sixth of DVIG, DPXP, DMAT, DDEF and DVAC together, adds it into DIASPA, and
    ''' under PagoVigencia "NO" rescales several absence concepts by the worker's FACTOR_SD and
    ''' rebuilds DAUS.
    ''' </summary>
    Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lSD As Object
        Try
            With mTRABAJADOR
                Dim CAP_PERIODO As CLS_PERIODO = mPERIODO
                Dim CAP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' The same formula is used for both PagoVigencia values. Example: DVIG 6 and
                    ' nothing else gives 6 / 6 = 1.
                    lSD = (CAP_CONCEPTOS.Item("DVIG").Total + CAP_CONCEPTOS.Item("DPXP").Total + _
                       CAP_CONCEPTOS.Item("DMAT").Total + CAP_CONCEPTOS.Item("DDEF").Total + CAP_CONCEPTOS.Item("DVAC").Total) / 6
                Else
                    lSD = (CAP_CONCEPTOS.Item("DVIG").Total + CAP_CONCEPTOS.Item("DPXP").Total + _
                       CAP_CONCEPTOS.Item("DMAT").Total + CAP_CONCEPTOS.Item("DDEF").Total + CAP_CONCEPTOS.Item("DVAC").Total) / 6
                End If
                ' A 7-day "SEMANAL" period already got its extra day in DVIG, so SEPD is set to
                ' zero and only that day counts.
                If CAP_PERIODO.Dias = 7 And CAP_PERIODO.Categoria.Trim = "SEMANAL" Then
                    CAP_CONCEPTOS.Item("SEPD").Cap1 = 0
                    CAP_CONCEPTOS.Item("SEPD").Total = 0
                Else
                    CAP_CONCEPTOS.Item("SEPD").Cap1 = lSD
                    CAP_CONCEPTOS.Item("SEPD").Total = lSD
                End If
                CAP_CONCEPTOS.Item("DIASPA").Total += CAP_CONCEPTOS.Item("SEPD").Total

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' Each of these values is multiplied by FACTOR_SD only when it is at least 1.
                    ' A fractional value such as 0.5 becomes 0. Methods reading these Totals
                    ' afterwards see the scaled figures.
                    CAP_CONCEPTOS.Item("DIASF").Total = IIf(CAP_CONCEPTOS.Item("DIASF").Total >= 1, CAP_CONCEPTOS.Item("DIASF").Total * mTRABAJADOR.FACTOR_SD, 0)
                    CAP_CONCEPTOS.Item("DIASP").Total = IIf(CAP_CONCEPTOS.Item("DIASP").Total >= 1, CAP_CONCEPTOS.Item("DIASP").Total * mTRABAJADOR.FACTOR_SD, 0)
                    CAP_CONCEPTOS.Item("DIASR").Total = IIf(CAP_CONCEPTOS.Item("DIASR").Total >= 1, CAP_CONCEPTOS.Item("DIASR").Total * mTRABAJADOR.FACTOR_SD, 0)
                    CAP_CONCEPTOS.Item("DIASS").Total = IIf(CAP_CONCEPTOS.Item("DIASS").Total >= 1, CAP_CONCEPTOS.Item("DIASS").Total * mTRABAJADOR.FACTOR_SD, 0)
                    CAP_CONCEPTOS.Item("DIASC").Total = IIf(CAP_CONCEPTOS.Item("DIASC").Total >= 1, CAP_CONCEPTOS.Item("DIASC").Total * mTRABAJADOR.FACTOR_SD, 0)
                    CAP_CONCEPTOS.Item("DIASX").Total = IIf(CAP_CONCEPTOS.Item("DIASX").Total >= 1, CAP_CONCEPTOS.Item("DIASX").Total * mTRABAJADOR.FACTOR_SD, 0)


                    ' DAUS is rebuilt from the scaled Totals together with the unscaled DINCAP,
                    ' DIASM and DIAST.
                    CAP_CONCEPTOS.Item("DAUS").Total = _
             CAP_CONCEPTOS.Item("DIASF").Total + CAP_CONCEPTOS.Item("DINCAP").Total + _
                    CAP_CONCEPTOS.Item("DIASM").Total + CAP_CONCEPTOS.Item("DIAST").Total + _
                    CAP_CONCEPTOS.Item("DIASO").Total + CAP_CONCEPTOS.Item("DIASP").Total + _
                     CAP_CONCEPTOS.Item("DIASR").Total + CAP_CONCEPTOS.Item("DIASS").Total
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPVA to its captured value or to one-sixth of DVAA (DVAA 6 gives 1), then adds it into
    ''' DIASPA.
    ''' </summary>
    Function c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim CAP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CAP_CONCEPTOS.Item("SEPVA").Capturado Then
                    CAP_CONCEPTOS.Item("SEPVA").Total = CAP_CONCEPTOS.Item("SEPVA").Cap1
                Else
                    CAP_CONCEPTOS.Item("SEPVA").Total = CAP_CONCEPTOS.Item("DVAA").Total / 6
                End If
                CAP_CONCEPTOS.Item("DIASPA").Total += CAP_CONCEPTOS.Item("SEPVA").Total

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A non-zero Cap1 counts as a capture even when the Capturado flag is off. Otherwise DAUS
    ''' takes the worker's DiasAusentismo.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim CAP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If CAP_CONCEPTOS.Item("DAUS").Cap1 <> 0 Or CAP_CONCEPTOS.Item("DAUS").Capturado Then
                    CAP_CONCEPTOS.Item("DAUS").Total = CAP_CONCEPTOS.Item("DAUS").Cap1
                Else
                    CAP_CONCEPTOS.Item("DAUS").Total = .DiasAusentismo
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period and stores the count
    ''' in DPE.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim CAP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim CAP_PERIODO As CLS_PERIODO = mPERIODO
                Dim lstr As String
                Dim lDIAPE As Integer
                Dim lDAUS As DataTable
                ' If the worker has no absence table, lDIAPE keeps its Integer default of 0, so
                ' DPE is set to 0.
                lDAUS = .GetAusentismos
                If lDAUS Is Nothing = False Then
                    ' Dates are wrapped in # and written month first, the form DataTable filter
                    ' expressions read as date literals.
                    lstr = "(fecha_ausentismo>=#" & Format(CAP_PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(CAP_PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    lDIAPE = lDAUS.Select(lstr).Length
                End If
                CAP_CONCEPTOS.Item("DPE").Total = lDIAPE
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC's Total with no capture check.
    ''' </summary>
    Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as DAUS: a non-zero Cap1 or the Capturado flag selects the captured value,
    ''' otherwise the worker's DiasIncapacidad is used.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the employer IMSS provision as the sum of eight parts, each a daily base times a
    ''' day count times a rate. Rates come from the most recent dbPORCIMSS row dated no later than
    ''' now, and the risk rate comes from the worker's employer-registration row. The disability
    ''' part goes to PROIV, the part at the cvp rate goes to PROCV, and the total goes to PIMSP.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CAP_PERIODO As CLS_PERIODO = mPERIODO
            Dim CAP_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            Dim lUMA, lCAPE25UMA, lCAPE3UMA As Double
            Dim lcDiasEspecial As Integer
            ' Base is the daily UMA when PIMSP is marked "SI", else the minimum wage. Limits at 25
            ' and 3 times this base decide the capped and excess calculations below.
            lUMA = IIf(CAP_CONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            lCAPE25UMA = lUMA * 25
            lCAPE3UMA = lUMA * 3
            ' Categories starting with "S" add one day to every day count below.
            Dim lDiaAdicional As Integer = IIf(Mid(CAP_PERIODO.Categoria, 1, 1) = "S", 1, 0)

            ' se buscan los dias del mes de la fecha del periodo actual (el periodo que estamos calculando)
            Dim tDiasMesActual As Integer = DateTime.DaysInMonth(Year(CAP_PERIODO.FechaInicial), Month(CAP_PERIODO.FechaInicial))
            ' lcDiasEspecial stays 0, so it adds nothing to the day counts.
            lcDiasEspecial = 0

            Dim lfilas As DataRow()
            Dim lfil As DataRow

            ' TARIFAS DE LA PROVISION DEL IMSS
            ' SE OBTIENE LA ULTIMA TARIFA VIGENTE QUE ES MENOR O IGUAL A LA FECHA ACTUAL
            Dim t_a2, t_a3, t_a4, t_a5, t_a9 As Double
            Dim tretiro As Double
            Dim tapico As Double
            Dim tarchivo As Double
            Dim tivp As Double
            Dim tivst As Double

            ' Sorting by FECHA descending makes the first row the latest one not after now. If no
            ' row qualifies, every rate stays 0 and so does the provision.
            lfilas = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            If lfilas.Length > 0 Then
                lfil = lfilas(0)
                t_a2 = lfil.Item("cfp")
                t_a3 = lfil.Item("cpp")
                t_a4 = lfil.Item("pdp")
                t_a5 = lfil.Item("crpp")
                tivp = lfil.Item("ivp")
                tarchivo = lfil.Item("guard")
                tivst = lfil.Item("ivst")
                ' Only retiro, cvp and APINF are checked for DBNull, defaulting to 0. A null in
                ' any other rate column raises an error that is caught below.
                tretiro = IIf(IsDBNull(lfil.Item("retiro")) = False, lfil.Item("retiro"), 0)
                tapico = IIf(IsDBNull(lfil.Item("cvp")) = False, lfil.Item("cvp"), 0)
                t_a9 = IIf(IsDBNull(lfil.Item("APINF")) = False, lfil.Item("APINF"), 0)
            End If
            Dim lDiasOfic As Integer
            Dim lDiasConf As Integer

            ' numero de dias de ausentismo sin incapacidad
            lDiasOfic = CAP_CONCEPTOS.Item("DAUS").Total - CAP_CONCEPTOS.Item("DINCAP").Total

            ' numero de dias INCAPACIDAD
            lDiasConf = CAP_CONCEPTOS.Item("DINCAP").Total

            ' RIESGO DE TRABAJO
            Dim tRiesgo As Double
            ' The first registration row for the worker supplies the work-risk rate. With no row,
            ' that part of the provision is 0.
            lfilas = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "'")
            If lfilas.Length > 0 Then
                lfil = lfilas(0)
                tRiesgo = lfil.Item("RIESGO_TRABAJO")
            Else
                tRiesgo = 0
            End If

            Dim tcffp, tcppp, tpdpp, tcrppp, trtppp, tivppp, tguardppp, tivstppp As Double

            ' Fixed fee, excess, cash benefits and the t_a5 part leave out incapacity days only.
            ' Example: Dias 7 in an "S" period gives 8, minus 1 incapacity day gives 7.
            tcffp = lUMA * (CAP_PERIODO.Dias + lDiaAdicional + lcDiasEspecial - lDiasConf) * (t_a2 / 100) ' cuota fija patronal
            'Cuotas Ordinarias: Enfermedades y Maternidad
            If (mTRABAJADOR.SueldoIntegrado > lCAPE3UMA) Then
                ' Only the part of the integrated salary above 3 × base is charged. Example: base
                ' 100, salary 500 gives (500 − 300) × days × t_a3 / 100.
                tcppp = (mTRABAJADOR.SueldoIntegrado - lCAPE3UMA) * (CAP_PERIODO.Dias + lDiaAdicional + lcDiasEspecial - lDiasConf) * (t_a3 / 100)
            Else
                tcppp = 0
            End If
            tpdpp = mTRABAJADOR.SueldoIntegrado * (CAP_PERIODO.Dias + lDiaAdicional + lcDiasEspecial - lDiasConf) * (t_a4 / 100) ' prest en dinero
            tcrppp = mTRABAJADOR.SueldoIntegrado * (CAP_PERIODO.Dias + lDiaAdicional + lcDiasEspecial - lDiasConf) * (t_a5 / 100)
            ' Work-risk, disability, archive and cvp parts leave out both incapacity days and the
            ' other absence days (DAUS minus DINCAP).
            trtppp = mTRABAJADOR.SueldoIntegrado * (CAP_PERIODO.Dias + lDiaAdicional + lcDiasEspecial - (lDiasConf + lDiasOfic)) * (tRiesgo / 100)

            ' From 25 × base upward, the salary used is lUMA × tivst instead of the worker's
            ' integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= lCAPE25UMA Then
                tivppp = lUMA * tivst * (CAP_PERIODO.Dias + lDiaAdicional - (lDiasConf + lDiasOfic)) * (tivp / 100)
            Else
                tivppp = mTRABAJADOR.SueldoIntegrado * (CAP_PERIODO.Dias + lDiaAdicional + lcDiasEspecial - (lDiasConf + lDiasOfic)) * (tivp / 100)

            End If

            tguardppp = mTRABAJADOR.SueldoIntegrado * (CAP_PERIODO.Dias + lDiaAdicional + lcDiasEspecial - (lDiasConf + lDiasOfic)) * (tarchivo / 100)
            If mTRABAJADOR.SueldoIntegrado >= lCAPE25UMA Then
                tivstppp = ((lUMA * tivst * (CAP_PERIODO.Dias + lDiaAdicional + lcDiasEspecial - (lDiasConf + lDiasOfic)))) * (tapico / 100)
                Dim lDNOM = CAP_CONCEPTOS.Item("DNOM").Total
                Dim lSEPD = CAP_CONCEPTOS.Item("SEPD").Total
                Dim lDPEND = CAP_CONCEPTOS.Item("DPEND").Total
                Dim lFactorInf = t_a9 / 100
            Else
                tivstppp = (mTRABAJADOR.SueldoIntegrado * (CAP_PERIODO.Dias + lDiaAdicional + lcDiasEspecial - (lDiasConf + lDiasOfic))) * (tapico / 100)
                Dim lSDI = mTRABAJADOR.SueldoIntegrado
                Dim lDNOM = CAP_CONCEPTOS.Item("DNOM").Total
                Dim lSEPD = CAP_CONCEPTOS.Item("SEPD").Total
                Dim lDPEND = CAP_CONCEPTOS.Item("DPEND").Total
                Dim lFactorInf = t_a9 / 100
            End If

            ' PROIV and PROCV keep the two parts separately, and PIMSP holds the sum of all eight
            ' parts.
            CAP_CONCEPTOS.Item("PROIV").Total = tivppp
            CAP_CONCEPTOS.Item("PROCV").Total = tivstppp
            CAP_CONCEPTOS.Item("PIMSP").Total = tcffp + tcppp + tpdpp + tcrppp + trtppp + tivppp + tguardppp + tivstppp

        Catch ex As Exception
            ' Like the other methods, a failure shows a message and leaves the concepts already
            ' written in place.
            System.Windows.Forms.MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
End Class
