' Calculates pay concepts keyed "12" through "21". Each function reads the capture fields Cap1,
' Cap2 and Cap3 and the Capturado flag from the entry with its key, and most then set that entry's
' Total, Exento and Gravado. Most functions also add into the PGR1 entry, and some into EXEN,
' EX17, EX19 or EX21, so these shared totals accumulate across calls and a second call in one
' calculation would add again. Vacation functions 20 and 20A write DIAS.Cap1 or read DIAS.Total,
' and p_21_PRIMA_VACACIONAL_PROPORCIONAL_ reads the Totals of 20 and 20A, so both must run before
' it. Each function catches its own exceptions and shows the message in a MessageBox rather than
' letting it propagate.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO

#Region "Formulas Percepciones"

    ''' <summary>
    ''' Total takes the first non-zero of Cap1, Cap2 and Cap3, in that order; with all three zero,
    ''' Total keeps whatever value it already held. Example: Cap1 0, Cap2 500, Cap3 300 gives Total
    ''' 500. The whole Total goes to PGR1, and Exento is 0, so Gravado equals Total.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If myConcepto("12").Cap1 <> 0 Then
                myConcepto("12").Total = myConcepto("12").Cap1
            ElseIf myConcepto("12").Cap2 <> 0 Then
                myConcepto("12").Total = myConcepto("12").Cap2
            ElseIf myConcepto("12").Cap3 <> 0 Then
                myConcepto("12").Total = myConcepto("12").Cap3
            End If
            ' Runs after Total is chosen, so when no capture field is set PGR1 grows by the Total
            ' left from before.
            myConcepto("PGR1").Total += myConcepto("12").Total
            myConcepto("12").Exento = 0
            myConcepto("12").Gravado = myConcepto("12").Total - myConcepto("12").Exento
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same first-non-zero rule and PGR1 accumulation as p_12_ANTICIPO_SUELDO_, to key
    ''' 13.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If myConcepto("13").Cap1 <> 0 Then
                myConcepto("13").Total = myConcepto("13").Cap1
            ElseIf myConcepto("13").Cap2 <> 0 Then
                myConcepto("13").Total = myConcepto("13").Cap2
            ElseIf myConcepto("13").Cap3 <> 0 Then
                myConcepto("13").Total = myConcepto("13").Cap3
            End If
            myConcepto("PGR1").Total += myConcepto("13").Total
            myConcepto("13").Exento = 0
            myConcepto("13").Gravado = myConcepto("13").Total - myConcepto("13").Exento
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same first-non-zero rule and PGR1 accumulation as p_12_ANTICIPO_SUELDO_, to key
    ''' 13A.
    ''' </summary>
    Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If myConcepto("13A").Cap1 <> 0 Then
                myConcepto("13A").Total = myConcepto("13A").Cap1
            ElseIf myConcepto("13A").Cap2 <> 0 Then
                myConcepto("13A").Total = myConcepto("13A").Cap2
            ElseIf myConcepto("13A").Cap3 <> 0 Then
                myConcepto("13A").Total = myConcepto("13A").Cap3
            End If
            myConcepto("PGR1").Total += myConcepto("13A").Total
            myConcepto("13A").Exento = 0
            myConcepto("13A").Gravado = myConcepto("13A").Total - myConcepto("13A").Exento
        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits the concept by field instead of choosing one of them: Cap1 is the Gravado part, Cap2
    ''' is the Exento part, and Total is their sum. Cap3 is not read. Example: Cap1 800, Cap2 200
    ''' gives Total 1000, PGR1 +800 and EXEN +200.
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pEXENTO, pGRAVADO As Double

            ' pGRAVADO and pEXENTO are local Doubles that start at 0, so a zero capture leaves its
            ' part at 0.
            If myConcepto("14").Cap1 <> 0 Then : pGRAVADO = myConcepto("14").Cap1 : End If
            If myConcepto("14").Cap2 <> 0 Then : pEXENTO = myConcepto("14").Cap2 : End If
            myConcepto("14").Total = pGRAVADO + pEXENTO
            myConcepto("PGR1").Total += pGRAVADO
            myConcepto("EXEN").Total += pEXENTO
            myConcepto("14").Exento = pEXENTO
            myConcepto("14").Gravado = pGRAVADO
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is Cap1 days times double SueldoDiario, whether or not the entry is marked Capturado,
    ''' and the whole amount is Gravado.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With mTRABAJADOR
                If myConcepto("15").Capturado Then
                    If myConcepto("15").Cap1 <> 0 Then
                        ' Example: Cap1 3 with SueldoDiario 400 gives 3 × 800 = 2400.
                        myConcepto("15").Total = myConcepto("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        myConcepto("15").Total = 0
                    End If
                Else
                    myConcepto("15").Total = (myConcepto("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2))
                End If
                myConcepto("PGR1").Total += myConcepto("15").Total
                myConcepto("15").Exento = 0
                myConcepto("15").Gravado = myConcepto("15").Total - myConcepto("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same first-non-zero rule and PGR1 accumulation as p_12_ANTICIPO_SUELDO_, to key
    ''' 16.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If myConcepto("16").Cap1 <> 0 Then
                myConcepto("16").Total = myConcepto("16").Cap1
            ElseIf myConcepto("16").Cap2 <> 0 Then
                myConcepto("16").Total = myConcepto("16").Cap2
            ElseIf myConcepto("16").Cap3 <> 0 Then
                myConcepto("16").Total = myConcepto("16").Cap3
            End If
            myConcepto("PGR1").Total += myConcepto("16").Total
            myConcepto("16").Exento = 0
            myConcepto("16").Gravado = myConcepto("16").Total - myConcepto("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' pUMA is the daily base for the Exento cap: UMA_Diario when AplicaUma is "SI",
            ' otherwise SalarioMinimoDf.
            Dim pUMA As Double = IIf(myConcepto("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Only a captured entry sets Total from Cap1 and feeds PGR1. When the entry is not
            ' captured, Total keeps its previous value and the split below still uses it.
            If myConcepto("17B").Capturado Then
                myConcepto("17B").Total = myConcepto("17B").Cap1
                myConcepto("PGR1").Total += myConcepto("17B").Total
            End If
            ' Exento and Gravado are reset first, so a zero Total leaves both at 0.
            myConcepto("17B").Exento = 0
            myConcepto("17B").Gravado = 0
            If myConcepto("17B").Total <> 0 Then
                ' Exento is half of Total, capped at 5 × pUMA when Cap1 is under 2 and at 10 ×
                ' pUMA otherwise. Example: pUMA 100, Cap1 and Total 3000: half is 1500, the cap is
                ' 1000, so Exento is 1000 and Gravado is 2000.
                If myConcepto("17B").Cap1 < 2 Then
                    If myConcepto("17B").Total / 2 > pUMA * 5 Then
                        myConcepto("17B").Exento = pUMA * 5
                    Else
                        myConcepto("17B").Exento = myConcepto("17B").Total / 2
                    End If
                Else
                    If myConcepto("17B").Total / 2 > pUMA * 10 Then
                        myConcepto("17B").Exento = pUMA * 10
                    Else
                        myConcepto("17B").Exento = myConcepto("17B").Total / 2
                    End If
                End If
                ' Only the Exento part accumulates in EX17; the full Total already went to PGR1
                ' above.
                myConcepto("EX17").Total += myConcepto("17B").Exento
                myConcepto("17B").Gravado = myConcepto("17B").Total - myConcepto("17B").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_CAL_Get_No_Prima_ for one worker key and returns the cap1 column of the first row as
    ''' a Double.
    ''' </summary>
    Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim miDAT As New DataTable
        Dim No_Prima As Double
        Try
            Using miCON As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            miCON.Open()
            Dim miCMD As New SqlCommand
            miCMD.Connection = miCON
            ' CommandTimeout is measured in seconds.
            miCMD.CommandTimeout = 30000
            miCMD.CommandType = CommandType.StoredProcedure
            miCMD.CommandText = "sp_CAL_Get_No_Prima_"
            miCMD.Parameters.Add("@clave_trabajador", clave_trabajador)
            ' The connection is already open, so Fill leaves it open, and the Using block closes
            ' it.
            Dim miDAD As New SqlDataAdapter(miCMD)
            miDAD.Fill(miDAT)
            ' With no rows, No_Prima keeps its default of 0 and that is the value returned.
            If miDAT.Rows.Count > 0 Then
                ' CDbl throws on a DBNull cap1, and that exception lands in the Catch.
                No_Prima = CDbl(miDAT.Rows(0).Item("cap1"))
            End If
            Get_No_Primas_ = No_Prima
            End Using
        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        End Try
    End Function
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim myConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Runs only when Cap1 or Cap2 is non-zero or the entry is Capturado. A non-zero
                ' Cap2 takes priority over Cap1.
                If myConceptos("19").Cap1 <> 0 Or myConceptos("19").Cap2 <> 0 Or myConceptos("19").Capturado = True Then
                    Dim Salarios As Double
                    '/////  Prima Dominical Proporcional
                    If myConceptos("19").Cap2 <> 0 Then
                        ' Total is days × SueldoDiario × gPARAMS02.PrimaDominical, and Exento is
                        ' capped at one Salarios per day. Example: Cap2 2, SueldoDiario 500,
                        ' PrimaDominical 0.25, Salarios 100 gives Total 250 and a cap of 200, so
                        ' Exento is 200 and Gravado is 50.
                        myConceptos("19").Total = (myConceptos("19").Cap2 * .SueldoDiario) * gPARAMS02.PrimaDominical
                        Salarios = IIf(myConceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If myConceptos("19").Total > (Salarios * myConceptos("19").Cap2) Then
                            ' EX19 is assigned, not added to, so it holds only this call's Exento.
                            ' This function adds nothing to PGR1.
                            myConceptos("EX19").Total = (Salarios * myConceptos("19").Cap2)
                            myConceptos("19").Exento = (Salarios * myConceptos("19").Cap2)
                            myConceptos("19").Gravado = myConceptos("19").Total - myConceptos("19").Exento
                        Else
                            myConceptos("EX19").Total = myConceptos("19").Total
                            myConceptos("19").Exento = myConceptos("19").Total
                            myConceptos("19").Gravado = myConceptos("19").Total - myConceptos("19").Exento
                        End If

                        '/////  Prima Dominical Capturada
                    ElseIf myConceptos("19").Cap1 <> 0 Then
                        ' Each exclusion list is matched with commas around the trimmed value, so
                        ' a list string needs a leading and a trailing comma for its first and
                        ' last codes to match. Example: ",A,B," matches type B as ",B,".
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            ' Each exclusion clears Capturado and leaves the function with Total,
                            ' Exento and Gravado as they were before the call.
                            myConceptos("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            myConceptos("19").Capturado = False
                            Exit Function
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            myConceptos("19").Capturado = False
                            Exit Function
                        ' A worker whose Descanso1 or Descanso2 is DOMINGO is also excluded. These
                        ' checks run only on the Cap1 path, never on the Cap2 path.
                        ElseIf .Descanso1.Trim = "DOMINGO" Or .Descanso2.Trim = "DOMINGO" Then
                            myConceptos("19").Capturado = False
                            Exit Function
                        Else
                            ' Uses the same formula and per-day cap as the Cap2 branch, with Cap1
                            ' as the day count.
                            myConceptos("19").Total = (myConceptos("19").Cap1 * .SueldoDiario) * gPARAMS02.PrimaDominical
                            Salarios = IIf(myConceptos("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If myConceptos("19").Total > (Salarios * myConceptos("19").Cap1) Then
                                myConceptos("EX19").Total = (Salarios * myConceptos("19").Cap1)
                                myConceptos("19").Exento = (Salarios * myConceptos("19").Cap1)
                                myConceptos("19").Gravado = myConceptos("19").Total - myConceptos("19").Exento
                            Else
                                myConceptos("EX19").Total = myConceptos("19").Total
                                myConceptos("19").Exento = myConceptos("19").Total
                                myConceptos("19").Gravado = myConceptos("19").Total - myConceptos("19").Exento
                            End If
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim myConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' Total comes from Cap1 days × SueldoDiario, else from Cap2 as an amount, else
                ' from DIAS.Total days × SueldoDiario. If none applies, Total keeps its prior
                ' value.
                If myConceptos("20").Cap1 <> 0 Then
                    myConceptos("20").Total = myConceptos("20").Cap1 * .SueldoDiario
                    ' Only the Cap1 path writes the day count into DIAS.Cap1; the other paths
                    ' leave DIAS.Cap1 unchanged.
                    myConceptos("DIAS").Cap1 = myConceptos("20").Cap1
                ElseIf myConceptos("20").Cap2 <> 0 Then
                    myConceptos("20").Total = myConceptos("20").Cap2
                ElseIf myConceptos("DIAS").Total > 0 Then
                    myConceptos("20").Total = (.SueldoDiario * myConceptos("DIAS").Total)
                End If
                myConceptos("PGR1").Total += myConceptos("20").Total
                myConceptos("20").Exento = 0
                myConceptos("20").Gravado = myConceptos("20").Total - myConceptos("20").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim myConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' When the entry is captured, Total is Cap1 × SueldoDiario and DIAS.Cap1 becomes Cap1,
            ' even when Cap1 is 0. When it is not captured, Total uses the DIAS.Total day count.
            ' Example: DIAS.Total 6 with SueldoDiario 400 gives 2400.
            If myConceptos("20A").Capturado Then
                If myConceptos("20A").Cap1 <> 0 Then
                    myConceptos("20A").Total = myConceptos("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    ' Overwrites any DIAS.Cap1 value written earlier by p_20_VACACIONES_.
                    myConceptos("DIAS").Cap1 = myConceptos("20A").Cap1
                Else
                    myConceptos("20A").Total = 0
                    myConceptos("DIAS").Cap1 = myConceptos("20A").Cap1
                End If
            Else
                myConceptos("20A").Total = mTRABAJADOR.SueldoDiario * myConceptos("DIAS").Total
            End If
            myConceptos("PGR1").Total += myConceptos("20A").Total
            myConceptos("20A").Exento = 0
            myConceptos("20A").Gravado = myConceptos("20A").Total - myConceptos("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim myConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim myTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim myPeriodo As CLS_PERIODO = mPERIODO
                Dim myConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                ' gPARAMS02.TipoPrimaVacacional selects the method: "P" calls the proportional
                ' function, "A" the anniversary one and "C" the captured one. Any other value
                ' computes nothing. The "C" variant does not receive the annual collection.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(myTrabajador, myPeriodo, myConceptos, myConceptosAnuales)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(myTrabajador, myPeriodo, myConceptos, myConceptosAnuales)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21A_PRIMA_VACACIONAL_CAPTURADA_(myTrabajador, myPeriodo, myConceptos)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim myConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim myTrabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim myPeriodo As CLS_PERIODO = mPERIODO
                Dim myConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim Diferencia As Double
                ' pUMA is the yearly Exento ceiling: 15 × UMA_Diario when Exento_UMA is set,
                ' otherwise 15 × SalarioMinimoDf. Example: 15 × 100 = 1500.
                Dim pUMA As Double = IIf(myConceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' A captured entry uses Cap1 days × SueldoDiario × 0.25, else Cap2 as an amount,
                ' else Cap3 percent of the 20 plus 20A Totals. An entry that is not captured takes
                ' 25% of those Totals.
                If myConceptos("21").Capturado Then
                    If myConceptos("21").Cap1 <> 0 Then
                        myConceptos("21").Total = (myConceptos("21").Cap1 * myTrabajador.SueldoDiario) * 0.25
                    ElseIf myConceptos("21").Cap2 <> 0 Then
                        myConceptos("21").Total = myConceptos("21").Cap2
                    ElseIf myConceptos("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage. Example: 50 applied to 20 and 20A Totals summing
                        ' to 2000 gives 1000.
                        myConceptos("21").Total = ((myConceptos("20").Total + myConceptos("20A").Total) * (myConceptos("21").Cap3 / 100))
                    Else
                        myConceptos("21").Total = 0
                    End If
                Else
                    myConceptos("21").Total = ((myConceptos("20").Total + myConceptos("20A").Total) * 0.25)
                End If

                ' EX21 is reset here, so when Total is zero or negative it stays 0 and Exento and
                ' Gravado are left untouched.
                myConceptos("EX21").Total = 0
                If myConceptos("21").Total > 0 Then
                    If Not myConceptosAnuales Is Nothing Then
                        Dim cad As CLS_CONCEPTO = myConceptosAnuales("EX21")
                        ' At the start of the year the full ceiling is available. Otherwise
                        ' Diferencia is what remains of pUMA after cad.AcumuladoAnual.
                        If myPeriodo.IsAnioInicio Then
                            Diferencia = pUMA
                        Else
                            ' Compares the text forms of both numbers, so values that print
                            ' identically give a Diferencia of 0.
                            If pUMA.ToString = cad.AcumuladoAnual.ToString Then
                                Diferencia = 0
                            Else
                                Diferencia = pUMA - cad.AcumuladoAnual
                            End If
                        End If

                        ' An accumulation above the ceiling would make Diferencia negative, so it
                        ' is clamped to 0.
                        If Diferencia < 0 Then
                            Diferencia = 0
                        End If

                        ' There are three cases. If the remaining room covers all of Total,
                        ' everything is Exento. If it covers part, Exento equals Diferencia and
                        ' the rest goes to PGR1. If there is no room, Exento is 0. Example: Total
                        ' 1000, ceiling 1500, accumulated 1200 gives Diferencia 300, Exento 300,
                        ' Gravado 700 and PGR1 +700.
                        If Diferencia > myConceptos("21").Total Then
                            myConceptos("EX21").Total = myConceptos("21").Total
                            myConceptos("21").Exento = myConceptos("21").Total
                            myConceptos("21").Gravado = myConceptos("21").Total - myConceptos("21").Exento
                        ElseIf Diferencia > 0 Then
                            myConceptos("EX21").Total = Diferencia
                            ' Only this partial case adds to PGR1; the other two cases leave PGR1
                            ' unchanged.
                            myConceptos("PGR1").Total += (myConceptos("21").Total - Diferencia)
                            myConceptos("21").Exento = Diferencia
                            myConceptos("21").Gravado = myConceptos("21").Total - myConceptos("21").Exento
                        Else
                            myConceptos("EX21").Total = 0
                            myConceptos("21").Exento = 0
                            myConceptos("21").Gravado = myConceptos("21").Total - myConceptos("21").Exento
                        End If
                    Else
                        ' Without an annual collection the ceiling applies to this Total alone.
                        ' Example: ceiling 1500 with Total 2000 gives Exento 1500 and Gravado 500.
                        If pUMA < myConceptos("21").Total And myConceptos("21").Total > 0 Then
                            myConceptos("EX21").Total = pUMA
                            myConceptos("21").Exento = pUMA
                            myConceptos("21").Gravado = myConceptos("21").Total - myConceptos("21").Exento
                        Else
                            myConceptos("EX21").Total = myConceptos("21").Total
                            myConceptos("21").Exento = myConceptos("21").Total
                            myConceptos("21").Gravado = myConceptos("21").Total - myConceptos("21").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
