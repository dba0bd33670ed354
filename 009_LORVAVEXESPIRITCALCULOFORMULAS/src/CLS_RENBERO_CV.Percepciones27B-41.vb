' Computes the earnings concepts of one worker for one period by writing Total, Exento and Gravado
' on entries of a concept collection keyed by code, such as "27B", "30" or "40". Most methods take
' a captured amount as the total, treat all of it as taxable and add it to the PGR1 or PGR2
' accumulator entry. The year-end bonus and profit-sharing methods instead split the total into an
' exempt part capped at 30 or 15 days of UMA or minimum wage, read from the global gPARAMS02.
' Several methods read day counts such as DNOM, DPEND, DVIG, DAUS and DIAST from the same
' collection, so those totals must already be set when these run. Every method catches its own
' exceptions and shows them in a message box, so writes made before a failure stay in place.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.OleDb
Imports MinetraLogic
Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Total is not reset first, so when the concept is not captured it keeps whatever
                ' Total it already held, unlike 27D and the other flat concepts that start from
                ' zero.
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                ' PGR1 is only ever added to, so running this method twice in one calculation
                ' counts the amount twice.
                .Item("PGR1").Total += .Item("27B").Total

                ' Nothing is exempt, so Gravado always equals Total.
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With

        Catch ex As Exception
            ' The exception is swallowed after the message, so an error from a missing key can
            ' leave 27B's Total set while PGR1 was never updated.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                ' Starting from zero means an uncaptured 27D contributes nothing to PGR1.
                .Item("27D").Total = 0

                If .Item("27D").Capturado = True Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If

                .Item("PGR1").Total += .Item("27D").Total

                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Same flat pattern as 27D: zero unless captured, then Cap1, fully taxable and
                ' added to PGR1.
                .Item("27E").Total = 0

                If .Item("27E").Capturado = True Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If

                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function

    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                ' Zero unless captured; the captured Cap1 becomes a fully taxable total that is
                ' added to PGR1.
                .Item("28").Total = 0

                If .Item("28").Capturado = True Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                ' Zero unless captured; this is the same entry "29" that the other-perceptions
                ' method writes.
                .Item("29").Total = 0

                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                ' Zero unless captured; Cap1 becomes a fully taxable total added to PGR1.
                .Item("29B").Total = 0

                If .Item("29B").Capturado = True Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If

                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS


                ' Capturado is not checked here: the first nonzero of Cap1, Cap2 and Cap3 wins,
                ' and if all three are zero Total keeps its previous value.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3

                End If

                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            ' When captured, Cap1 counts days of daily salary and Cap2 is a direct amount; Cap1
            ' wins if both are set, e.g. Cap1 = 15 with SueldoDiario 400 gives 6000.
            If mCONCEPTOS("30").Capturado = True Then
                If (mCONCEPTOS("30").Cap1 <> 0) Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' An uncaptured bonus still uses Cap1 as days of salary, so a Cap1 of zero gives a
                ' zero total.
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' Yearly exempt ceiling is 30 days of UMA or minimum wage, e.g. UMA_Diario 100 gives
            ' 3000.
            Dim Gexento As Double = IIf((mCONCEPTOS("30").Exento_UMA), _
                                        gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The ceiling is compared with the year's accumulated exempt bonus as strings; equal
            ' values leave nothing exempt, otherwise the accumulated amount is subtracted, e.g.
            ' 3000 - 1000 = 2000 left.
            If CStr(Gexento) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                Gexento = 0
            Else
                Gexento -= mANUALES("EX30").AcumuladoAnual
            End If
            ' Clamped so an accumulated exemption above the ceiling leaves zero rather than a
            ' negative exemption.
            Gexento = IIf(Gexento <= 0, 0, Gexento)

            ' With 2000 exempt left and a total of 2500, EX30 and Exento become 2000 and 500 goes
            ' to Gravado and to PGR2; a total of 1500 would be fully exempt and add zero to PGR2.
            If mCONCEPTOS("30").Total > Gexento Then
                mCONCEPTOS("EX30").Total = Gexento
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = Gexento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus proportionally per payroll: a captured Cap1 is taken as the
    ''' amount, otherwise the annual bonus days for the worker's type and seniority are spread over
    ''' the days paid in this period. The exempt cap is 30 days of UMA or minimum wage without
    ''' subtracting amounts already exempted in the year, and PGR2 is not touched here.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim DiasAguinaldo As Double
        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mP As CLS_PERIODO = mPERIODO

                Dim Annos As Integer
                Dim DiasMesCompleto As Integer
                Dim Gexento As Double = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' Number of days in the month where the period starts, used only for the 31-day
                ' check below.
                Dim mDia As Integer = Date.DaysInMonth(Year(mP.FechaInicial), Month(mP.FechaInicial))

                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    If Gexento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Gexento
                        .Item("30").Gravado = .Item("30").Total - Gexento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    DiasMesCompleto = 0
                    ' One extra day is paid only when all five conditions hold: a 31-day month, a
                    ' period category starting with "Q", a month-end period, a worker type
                    ' starting with "C" and the PagoConfianza setting.
                    If mDia = 31 And Mid(mP.Categoria, 1, 1) = "Q" And mP.IsMesFin = True And Mid(mT.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        DiasMesCompleto = 1
                    End If
                    ' Completed years of service plus one, so the first year is 1.
                    Annos = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim foundRows As Data.DataRow()
                    ' Looks up the integration row for the worker type and seniority year;
                    ' apostrophes are doubled so the type can sit inside the quoted filter.
                    foundRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & Annos & "'")
                    ' With no matching row DiasAguinaldo stays zero, so the bonus total and its
                    ' exempt part become zero.
                    If foundRows.Length > 0 Then
                        ' Annual bonus days over 365 give the bonus days earned per day worked,
                        ' e.g. 15 days gives about 0.0411.
                        DiasAguinaldo = CInt(foundRows(0)("dias_aguinaldo")) / 365
                    End If

                    ' Cap1 is overwritten with the per-day factor, so after this run it no longer
                    ' holds a captured value.
                    .Item("30").Cap1 = DiasAguinaldo
                    ' Example: factor 0.0411 with 15 DNOM days, 0 DPEND and 1 extra day gives 16
                    ' days; at SueldoDiario 500 that is about 328.8.
                    .Item("30").Total = DiasAguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + DiasMesCompleto) * mT.SueldoDiario

                    ' A total under the cap is fully exempt; otherwise exactly the cap is exempt
                    ' and the rest is taxable.
                    If Gexento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Gexento
                        .Item("30").Gravado = .Item("30").Total - Gexento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' When not captured, Total keeps whatever value it already held and only the
                ' exempt split below is recomputed.
                If .Item("31").Capturado = True Then

                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If

                End If
                ' Exempt ceiling is 15 days of UMA or minimum wage, e.g. UMA_Diario 100 gives
                ' 1500.
                Dim Gexento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' With a 1500 ceiling and a total of 2000, EX31 and Exento become 1500 and the
                ' taxable 500 is added to PGR2.
                If .Item("31").Total > Gexento Then
                    .Item("EX31").Total = Gexento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = Gexento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' Not reset when uncaptured, so the prior Total flows into PGR1 again.
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' When captured, Cap1 wins over Cap2, and both zero gives zero; when not captured
                ' the previous Total is kept.
                If mCONCEPTOS("32B").Capturado = True Then

                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If

                End If

                ' The whole amount goes to PGR2 rather than PGR1 and none of it is exempt.
                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function


    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The daily base is UMA when AplicaUma is "SI" and minimum wage otherwise.
            Dim diario As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim MaxExento As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dnom As Double = mCONCEPTOS("DNOM").Total
            ' Cap on a computed premium: daily base times nomina days, e.g. 100 * 15 = 1500.
            Dim MaxImporte As Double = diario * Dnom
            With mCONCEPTOS("40")
                If .Capturado = True Then

                    ' A captured premium takes the first nonzero of Cap1, Cap2 and Cap3 and is not
                    ' capped.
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

                    ' Workers with category factor "C" use the Cp rate per day worked, or the
                    ' fixed Cc amount if no rate is set; others use the Sp rate per day, or Sc
                    ' spread over 15 days.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Days worked are vigent days minus absences, e.g. base 100, rate 0.1
                            ' and 15 - 1 = 14 days give 140.
                            .Total = diario * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = diario * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is treated as a 15-day amount, e.g. Sc 300 with 14 days worked
                            ' gives 280.
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If
                    End If
                    ' When no parameter is positive, the Total left from before is still checked
                    ' against the cap.
                    If .Total >= MaxImporte Then
                        .Total = MaxImporte
                    End If

                End If
                ' The whole premium is taxable, and it is not added to PGR1 or PGR2 here.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS
                Dim tp As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else

                    ' DIF is the number of absences beyond DIAST, floored at zero; any positive
                    ' value cancels the company 001 premiums below.
                    Dim DIF As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    DIF = IIf(DIF < 0, 0, DIF)


                    ' The checks run in sequence, so a later matching rule overrides an earlier
                    ' one; workers matching none keep their previous Total.
                    If tp.ClaveCompania.Trim = "001" And Mid(tp.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300

                    End If
                    If tp.ClaveCompania.Trim = "001" And Mid(tp.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200

                    End If
                    If tp.ClaveCompania.Trim = "001" And Mid(tp.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200

                    End If

                    ' Example: company 001, position 188x, 2 absences and DIAST 1 gives DIF 1, so
                    ' the 300 becomes 0.
                    If tp.ClaveCompania.Trim = "001" And (Mid(tp.ClavePuesto.Trim, 1, 3) = "188" Or Mid(tp.ClavePuesto.Trim, 1, 2) = "32" Or Mid(tp.ClavePuesto.Trim, 1, 3) = "187") AndAlso DIF > 0 Then
                        .Item("40B").Total = 0

                    End If

                    ' Company 005 branch 012 is not subject to the absence check and always gets
                    ' 100 for positions starting with 188.
                    If tp.ClaveCompania.Trim = "005" And tp.ClaveSucursal.Trim = "012" And Mid(tp.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100

                    End If
                End If
                ' The amount is added to PGR1 whether it was captured or computed.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim diario As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim MaxExento As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dnom As Double = mCONCEPTOS("DNOM").Total
            ' As in the punctuality premium, computed amounts are capped at the daily base times
            ' DNOM days.
            Dim MaxImporte As Double = diario * Dnom
            With mCONCEPTOS("41")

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

                    ' For category "C" the Cp daily rate takes precedence over the fixed Cc
                    ' amount.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = diario * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' For other categories the 15-day Sc amount is checked before the Sp daily
                        ' rate, the reverse of the punctuality premium's order.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = diario * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If

                    End If
                    ' Only computed totals are capped; captured ones are taken as entered.
                    If .Total >= MaxImporte Then
                        .Total = MaxImporte
                    End If
                End If
                ' Fully taxable, and, as with concept 40, no accumulator entry is updated here.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region
End Class
