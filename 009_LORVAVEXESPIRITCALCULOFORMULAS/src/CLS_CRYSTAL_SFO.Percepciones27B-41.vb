' Computes individual payroll perception concepts for one worker and period by reading and writing
' entries of the shared concept collection, keyed by concept code. Most methods put a captured
' amount, either Cap1 or the first nonzero of Cap1 to Cap3, into Total. They then split Total into
' Exento and Gravado, and several also add their taxable part into the PGR1 or PGR2 accumulator
' entries, so running such a method twice adds its amount twice. Aguinaldo and PTU cap the exempt
' part at a multiple of UMA_Diario or SalarioMinimoDf from gPARAMS02. The day-based methods read
' DNOM, DPEND, DVIG, DAUS or DIAST, so those entries must already hold their values when these
' methods are called.
Imports System.Math
Imports System.Linq
Imports CapaNegocios
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_INTERFACES
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS_PERSONAL

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is only set when the concept was captured; otherwise it is not reset, so whatever
    ''' value 27B already holds is what gets added to PGR1 and reported as taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' PGR1 is a running sum fed by several concepts, so this addition must happen once
                ' per calculation pass.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27B").Total
                ' With Exento forced to 0, the whole Total becomes Gravado, e.g. a captured 250
                ' gives Exento 0 and Gravado 250.
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento


            End With


        Catch ex As Exception
            ' On any exception the method shows its own name with the message and returns
            ' normally; assignments made before the failure, such as the PGR1 addition, stay in
            ' the collection.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Unlike 27B, Total is cleared first, so an uncaptured concept adds 0 to PGR1 instead of a
    ''' leftover value from an earlier pass.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado = True Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 27D: reset to 0, take Cap1 when captured, add it to PGR1 and treat all of it
    ''' as taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same reset, capture, PGR1 and fully taxable pattern as 27D, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado = True Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes concept 29, which p_29_OTRAS_PERCEPCIONES_ also writes and adds to PGR1, so running
    ''' both for one collection counts concept 29 in PGR1 twice.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

#Region "NUEVOS CONCEPTOS"
    ''' <summary>
    ''' Same reset, capture, PGR1 and fully taxable pattern as 27D, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado = True Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3, e.g. Cap1 0, Cap2 400,
    ''' Cap3 90 gives 400; if all three are 0, Total is left unchanged rather than cleared.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception

            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, Cap1 is read as a number of days paid at SueldoDiario and Cap2 as a direct
    ''' amount; uncaptured also uses Cap1 times SueldoDiario, which p_30_AGUINALDONOM_ may have
    ''' overwritten with its daily factor.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The yearly exempt limit is 30 days of UMA or of the minimum wage, depending on the
            ' concept's Exento_UMA flag; the next line subtracts the exempt amount already
            ' accumulated this year in EX30.
            Dim EXENTO_MAX As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Comparing the string forms treats values that print the same as equal, so a fully
            ' used limit yields exactly 0 instead of a tiny floating-point remainder.
            If CStr(EXENTO_MAX) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then EXENTO_MAX = 0 Else EXENTO_MAX -= mANUALES.Item("EX30").AcumuladoAnual
            ' A negative remainder, when the accumulated exempt already exceeds the limit, is
            ' clamped to 0 so the whole payment becomes taxable.
            EXENTO_MAX = IIf(EXENTO_MAX <= 0, 0, EXENTO_MAX)
            ' Example: UMA 100 gives limit 3000; with 1000 already accumulated, 2000 remains; a
            ' Total of 5000 sets EX30 to 2000, adds 3000 to PGR2 and makes Gravado 3000.
            If mCONCEPTOS.Item("30").Total > EXENTO_MAX Then
                mCONCEPTOS.Item("EX30").Total = EXENTO_MAX
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = EXENTO_MAX
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Total fits within the remaining limit, so all of it is exempt and PGR2 receives
                ' 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Unlike p_30_AGUINALDO_, this limit is not reduced by the annual accumulation and
                ' nothing is added to PGR2; only the concept's own Exento, Gravado and EX30 are
                ' set.
                Dim EXENTO_MAX As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                ' Days in the month of the period's start date; only the 31-day case matters
                ' below.
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                If .Item("30").Capturado = True Then

                    ' A captured amount is taken as is and only split against the 30-day limit,
                    ' e.g. limit 3000 and Cap1 3500 give Exento 3000 and Gravado 500.
                    .Item("30").Total = .Item("30").Cap1
                    If EXENTO_MAX > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = EXENTO_MAX
                        .Item("30").Gravado = .Item("30").Total - EXENTO_MAX
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else

                    Dim MesMas As Integer = 0
                    ' Adds one extra day only when all of these hold: a 31-day month, a category
                    ' starting with Q, the period closing the month, a worker type starting with C
                    ' and PagoConfianza enabled.
                    If (DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True) And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        MesMas = 1

                    End If
                    'AQUI SUMAMOS EL AGUINALDO
                    Dim Year As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim AguinaldoIntegrado As Double
                    ' The seniority key is the year of service in progress: the completed years
                    ' to the period's end, plus 1. Someone hired late in one year with a period
                    ' ending early the next is still in year 1.
                    Dim dFACTOR() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Year & "'")
                    ' The factor is the integer dias_aguinaldo for the worker type and seniority
                    ' year divided by 365; with no matching row it stays 0 and the aguinaldo
                    ' computes to 0.
                    If dFACTOR.Length > 0 Then AguinaldoIntegrado = CInt(dFACTOR(0).Item("dias_aguinaldo")) / 365.0

                    ' Cap1 is overwritten with the daily factor, replacing any value previously
                    ' held there.
                    .Item("30").Cap1 = AguinaldoIntegrado
                    ' Example: 15 aguinaldo days give 15/365 = 0.041096; with DNOM 15, DPEND 0 and
                    ' one extra day, 16 days at a SueldoDiario of 500 give 0.041096 × 16 × 500 =
                    ' 328.77.
                    .Item("30").Total = AguinaldoIntegrado * (.Item("DNOM").Total + .Item("DPEND").Total + (MesMas)) * mTRABAJADOR.SueldoDiario
                    ' The limit is a strict upper bound for full exemption; a Total exactly equal
                    ' to the limit takes the else branch and still has Gravado 0.
                    If EXENTO_MAX > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = EXENTO_MAX
                        .Item("30").Gravado = .Item("30").Total - EXENTO_MAX
                    End If

                    ' EX30 mirrors the exempt part so later yearly accumulation can read it.
                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, Total keeps whatever value it already held; when captured with all three
    ''' Cap fields at 0, Total becomes 0.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                ' The PTU exempt limit is 15 days of UMA or of the minimum wage, with no annual
                ' deduction; e.g. UMA 100 gives 1500, so a Total of 4000 sets EX31 to 1500 and
                ' adds 2500 to PGR2.
                Dim EXENTO_MAX As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > EXENTO_MAX Then
                    .Item("EX31").Total = EXENTO_MAX
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = EXENTO_MAX
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' Total is within the limit, so the whole amount is exempt, EX31 equals Total
                    ' and PGR2 is unchanged.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' As with 27B, Total is only set when captured, so an uncaptured concept adds its existing
    ''' Total to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1

                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

#Region "NUEVOS CONCEPTOS"
    ''' <summary>
    ''' Takes Cap1, then Cap2, as a direct amount; the full Total goes to PGR2 rather than PGR1 and
    ''' is entirely taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Does not add anything to PGR1 or PGR2; it only sets concept 40's Total, Exento and Gravado.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' The daily base is UMA only when AplicaUma is exactly "SI"; any other value selects
            ' the minimum wage.
            Dim uma As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim fSDI As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiasPeriodo As Double = mCONCEPTOS.Item("DNOM").Total
            ' The calculated premium is capped at one base per nominal day, e.g. base 100 and DNOM
            ' 15 give 1500; a factor of 1.2 over 14 worked days gives 1680 and is cut to 1500.
            ' Captured amounts skip this cap.
            Dim MaxEstimulo As Double = uma * DiasPeriodo
            With mCONCEPTOS.Item("40")
                If .Capturado Then
                    ' Captured values take the first nonzero of Cap1 to Cap3, or 0 when all are
                    ' zero.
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

                    'Se paga el estimulo de acuerdo a la categoria
                    'INI

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then ' FACTOR DEL ESTIMULO PARA PRODUCTIVOS

                            ' Days paid are DVIG minus DAUS, e.g. 15 valid days with 1 absence
                            ' give 14 days at base times the factor.
                            .Total = uma * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then ' MONTO FIJO DEL ESTIMULO PARA CONFIANZA

                            ' A fixed amount is used only when the factor parameter is not
                            ' positive; if neither parameter is positive, Total keeps its earlier
                            ' value before the cap is applied.
                            .Total = gPARAMS02.PremioPuntualidadCc

                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then ' FACTOR DEL ESTIMULO PARA PRODUCTIVOS

                            .Total = uma * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then ' MONTO PESOS DE ESTIMULO PARA CONFIANZA -- SE DIVIDE ENTRE 15 PARA SACAR EL ESTIMULO DIARIO PERO SE DEBE PAGAR AL FINAL DE MES (15/AL 30)

                            ' The monthly amount is turned into a daily rate by dividing by 15,
                            ' e.g. 300 over 15 gives 20 a day, times DVIG minus DAUS days.
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        End If
                    End If
                    'FIN
                    If .Total >= MaxEstimulo Then .Total = MaxEstimulo
                End If
                ' The whole premium is treated as taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, the amount is a fixed sum chosen by company, branch and position prefix;
    ''' later checks override earlier ones, and with no match Total keeps its previous value.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Absences beyond DIAST, clamped at 0, e.g. DAUS 2 and DIAST 1 give 1.
                    Dim FaltanMenosDias As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    FaltanMenosDias = IIf(FaltanMenosDias < 0, 0, FaltanMenosDias)
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If
                    ' Any such excess absence cancels the premium for positions 188, 187 and 32 in
                    ' company 001, e.g. position 1880 with 1 excess day ends at 0.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") AndAlso FaltanMenosDias > 0 Then
                        .Item("40B").Total = 0
                    End If
                    ' Company 005, branch 012, position 188 gets 100 and is not subject to the
                    ' absence check above.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If

                End If
                ' Unlike concepts 40 and 41, this premium is added to PGR1 and is fully taxable.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_40_PremioPuntualidad using concept 41 and the asistencia parameters, but for
    ''' categories other than C the Sc daily-rate amount is checked before the Sp factor.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim uma As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim fSDI As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiasPeriodo As Double = mCONCEPTOS.Item("DNOM").Total
            Dim MaxEstimulo As Double = uma * DiasPeriodo
            With mCONCEPTOS.Item("41")
                If .Capturado Then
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
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then ' FACTOR DEL ESTIMULO PARA PRODUCTIVOS

                            .Total = uma * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then ' MONTO FIJO DEL ESTIMULO PARA CONFIANZA

                            .Total = gPARAMS02.PremioAsistenciaCc

                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then ' MONTO PESOS DE ESTIMULO PARA CONFIANZA -- SE DIVIDE ENTRE 15 PARA SACAR EL ESTIMULO DIARIO PERO SE DEBE PAGAR AL FINAL DE MES (15/AL 30)

                            ' Sc is a monthly amount turned into a daily rate over 15 days, e.g.
                            ' 450 over 15 gives 30 a day, times DVIG minus DAUS days.
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then ' FACTOR DEL ESTIMULO PARA PRODUCTIVOS

                            .Total = uma * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)

                        End If
                    End If
                    ' Only calculated amounts reach this cap of base times DNOM; captured amounts
                    ' are kept as entered.
                    If .Total >= MaxEstimulo Then .Total = MaxEstimulo
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
End Class
