' Computes the payroll perception concepts 10A through 20 for one worker in one period. Each p_
' method reads its concept's capture fields (Capturado, Cap1, Cap2, Cap3) from the shared concept
' collection and sets Total. It then splits Total into Exento and Gravado, and most methods add
' Total into "PGR1" and exempt parts into "EX10", "EXEN", "EX17", "EX18" or "EX19". Exemption
' limits come from gPARAMS02, using UMA_Diario or SalarioMinimoDf depending on each concept's
' flag. Some methods read what others wrote, so 10, 17 and 18 must run before 10C, and the day
' concepts before 13.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_DRATAVO_518 : Implements I_FORMULARIO


#Region "SUBRUTINAS"
    ''' <summary>
    ''' Splits pay for Dias days at double the daily wage into total, exempt and taxed parts. It
    ''' also carries a running exempt total against a limit of five daily base amounts per day
    ''' counted. Index 0 holds the total, 1 the exempt part, 2 the taxed part and 3 the updated
    ''' exempt accumulation.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal Dias As Double,
                                     ByVal MontoAnterior As Double,
                                     ByVal nExentos As Double,
                                     ByVal AcumEx As Double,
                                     ByVal ExentoUMA As Boolean) As Double()

        Try
            Dim Trab = mTRABAJADOR

            ' Declares five elements (indexes 0 to 4), all starting at zero, so a Dias of zero or
            ' less returns an array of zeros.
            Dim rESULTADO(4) As Double
            Dim Exento As Double
            Dim EXENTO5 As Double

            If Dias <= 0 Then
                GoTo SALIDA
            End If

            Exento = CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            ' Fractional days count as whole days, so 2.5 days gives 3 exempt days and 2 days
            ' gives 2.
            nExentos = CDbl(IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias)))                                'Asigna los dias exentos 5 segun su lugar en el calendario
            ' With a daily base of 100 and 3 counted days the limit is 100 * 5 * 3 = 1500.
            EXENTO5 = Exento * 5 * nExentos

            ' A daily wage of 300 over 2.5 days gives 300 * 2 * 2.5 = 1500.
            rESULTADO(0) = Trab.SueldoDiario * 2 * Dias

            ' At or below SalarioMinimoDf the whole amount is exempt and the taxed slot stays
            ' zero. This test uses SalarioMinimoDf even when ExentoUMA chose UMA_Diario for the
            ' limit.
            If Trab.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                rESULTADO(1) = rESULTADO(0)
                rESULTADO(3) = rESULTADO(0)
            Else
                ' Above that wage, half the amount may be exempt up to the limit. Wage 300, 2
                ' days, base 100: the total is 1200, half is 600, and the limit is 1000, so 600 is
                ' exempt and 600 is taxed.
                If rESULTADO(0) / 2 <= EXENTO5 Then
                    rESULTADO(1) = rESULTADO(0) / 2
                    rESULTADO(2) = rESULTADO(0) / 2
                    rESULTADO(3) = rESULTADO(0) / 2
                Else
                    ' Wage 1000, 1 day, base 100: the total is 2000, half is 1000, and the limit
                    ' is 500, so 500 is exempt and 1500 is taxed.
                    rESULTADO(1) = EXENTO5
                    rESULTADO(2) = rESULTADO(0) - EXENTO5
                    rESULTADO(3) = EXENTO5
                End If
            End If

            ' AcumEx is exemption already used. With 400 used, 500 new and a limit of 500, the sum
            ' of 900 exceeds the limit, so the exempt part becomes 100 and the accumulation is
            ' held at 500.
            If AcumEx + rESULTADO(3) > EXENTO5 Then
                rESULTADO(1) = EXENTO5 - AcumEx
                ' Keeps the exempt part from going negative when AcumEx alone is already past the
                ' limit.
                If rESULTADO(1) < 0 Then rESULTADO(1) = 0
                rESULTADO(3) = EXENTO5
            Else
                rESULTADO(3) = AcumEx + rESULTADO(3)
            End If


' Reached directly when Dias is zero or less.
SALIDA:
            Return rESULTADO
        Catch ex As Exception
            ' After the message the function ends without a Return, so the caller receives
            ' Nothing.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


#End Region

    ''' <summary>
    ''' When captured, Total is the amount typed in Cap1; otherwise Total keeps whatever it held.
    ''' The amount is fully taxed. Each call adds to PGR1, so it must run once per calculation.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then           'CASO DEL DEPARTAMENTO DE COSTURA QUE TIENEN 20 HRS EXTRAS A DOBLE DE SUELDO Y FESTIVO
                    .Item("10A").Total = .Item("10A").Cap1          'INTRODUCIDOS A MANO
                End If


                ' PGR1 is a running sum shared by most perception methods in this class.
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs only when 10C is captured, and Overridable lets a derived formula replace it. Cap1 is
    ''' priced at one seventh of the daily wage, doubled. For example, Cap1 3 with a wage of 350
    ''' gives 3 * 50 * 2 = 300.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim EXENTO As Double
        Dim EXENTO5 As Double
        Dim eXTRASfIJAS As Double

        Try
            With mCONCEPTOS
                Dim Trab = mTRABAJADOR
                If .Item("10C").Capturado Then
                    .Item("10C").Total = .Item("10C").Cap1 * (Trab.SueldoDiario / 7) * 2
                    ' Resets the split before recomputing it, so a zero Total leaves both parts at
                    ' zero.
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    ' Only the exact text "SI" selects UMA_Diario; any other value uses
                    ' SalarioMinimoDf.
                    EXENTO = CDbl(IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    EXENTO5 = EXENTO * 5

                    If .Item("10C").Total <> 0 Then
                        ' A wage at or below the chosen daily base makes the whole amount exempt,
                        ' and the combined check below is skipped.
                        If Trab.SueldoDiario <= EXENTO Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Base 100 gives a limit of 500. A total of 600 exempts 300, while a
                            ' total of 1400 exempts 500 and taxes 900.
                            If .Item("10C").Total / 2 <= EXENTO5 Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = EXENTO5
                                .Item("10C").Gravado = .Item("10C").Total - EXENTO5
                            End If
                            ' Reads Exento already set on 10, 17 and 18, so those must be computed
                            ' first. When their sum exceeds the limit, 10C's exempt part goes to
                            ' zero and all of it is taxed. Otherwise the split above stands.
                            eXTRASfIJAS = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If eXTRASfIJAS > EXENTO5 Then
                                .Item("10C").Exento = EXENTO5 - eXTRASfIJAS
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If

                        End If
                        ' Exempt amounts accumulate into EX10 and EXEN only when Total is nonzero.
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
    ''' Same pattern as 10A. A captured Cap1 becomes Total, the amount is added to PGR1 and it is
    ''' fully taxed.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("12").Capturado = True Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs only for company keys 001 to 005, yet Total is zeroed for every worker first. The
    ''' amount is either typed in Cap1 or computed from days worked. It is always fully taxed.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim trab = mTRABAJADOR
            Dim Topes As Double
            Dim DiasPA As Double
            Dim DiasA As Double
            Dim dvigS As Double

            Dim gCONCEPTOS = mCONCEPTOS
            Dim gTopeExento As Boolean = False

            ' Selects the daily base for the limit with the same "SI" test as other concepts.
            Dim EXENTO As Double = CDbl(IIf(gCONCEPTOS("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            With mPERIODO
                Dim Dias = .Dias
            End With

            Dim gDiasGrav As Double = 0
            gCONCEPTOS("13").Total = gDiasGrav
            If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

                ' A captured nonzero Cap1 is a manual amount. A captured zero Cap1 asks for the
                ' automatic amount only when Cap3 is 1, and an uncaptured concept always gets the
                ' automatic amount.
                If mCONCEPTOS("13").Capturado Then
                    If mCONCEPTOS("13").Cap1 <> 0 Then
                        mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                        gDiasGrav = mCONCEPTOS("13").Total
                    Else
                        ' In this single-line If, both statements after Else belong to the Else
                        ' branch.
                        If mCONCEPTOS("13").Cap3 = 1 Then gTopeExento = True Else gDiasGrav = 0 : mCONCEPTOS("13").Total = gDiasGrav
                    End If
                Else
                    gTopeExento = True
                End If

                If gTopeExento Then

                    ' Doubling single quotes keeps a worker key containing a quote from breaking
                    ' the filter expression.
                    Dim dtx As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")

                    Dim Aplicar As Boolean = False
                    If dtx.Length > 0 Then
                        ' Only the first matching row is read, and a DBNull flag counts as False,
                        ' as does a worker with no row.
                        Aplicar = IIf(Not IsDBNull(dtx(0)("COMP_EJECUTIVA")) = True, dtx(0)("COMP_EJECUTIVA"), False)
                    End If

                    If Aplicar Then
                        ' A nonblank key must match a whole entry of the list (spaces ignored).
                        ' The routine exits with Total still zero and the split not set.
                        If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        dvigS = gCONCEPTOS("DVIG").Total + gCONCEPTOS("DVAC").Total + gCONCEPTOS("SEPD").Total

                        ' Days counted are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus
                        ' DIASO, floored at zero. For example, DVIG 15 and DAUS 2 with the rest
                        ' zero gives 13.
                        DiasA = gCONCEPTOS("DVAC").Total + gCONCEPTOS("DIASC").Total + gCONCEPTOS("DPEND").Total
                        DiasPA = gCONCEPTOS("DAUS").Total

                        dvigS = gCONCEPTOS("DVIG").Total + DiasA - DiasPA

                        dvigS += gCONCEPTOS("DIASO").Total

                        If dvigS <= 0 Then dvigS = 0

                        ' The cap works out to 1.3 times the daily base per day, while the amount
                        ' is 0.13 of the daily wage per day. With base 100 and 13 days the cap is
                        ' 1690. A wage of 500 gives 845, but a wage of 2000 gives 3380, which is
                        ' cut to 1690.
                        Topes = EXENTO * 10 * 30 * 0.13 / 30 * dvigS
                        gDiasGrav = mTRABAJADOR.SueldoDiario * 0.13 * dvigS
                        If gDiasGrav > Topes Then gDiasGrav = Topes

                        ' Cap2 keeps the computed amount visible alongside Total.
                        gCONCEPTOS("13").Cap2 = gDiasGrav
                        gCONCEPTOS("13").Total = gDiasGrav
                    End If
                End If

                ' Compensation 13 has no exempt part, and it is not added to PGR1.
                gCONCEPTOS("13").Exento = 0
                gCONCEPTOS("13").Gravado = gDiasGrav

            End If

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern as 10A for concept 13A: a captured Cap1 becomes Total, which is added to PGR1
    ''' and fully taxed.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("13A").Capturado = True Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total

                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A nonzero Cap1 decides here, not Capturado, so a zero Cap1 leaves the previous Total in
    ''' place before it is added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total

                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Both branches price Cap1 at double the daily wage, and a zero Cap1 gives zero either way.
    ''' For example, Cap1 2 with a wage of 300 gives 1200, and Cap2 100 raises it to 1300. The
    ''' amount is fully taxed.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                'aqui se checa la situacion donde por el MOmento  los dos son capturado
                'se normaliza con el modelo o solucion de la clase con el defin de cumplir
                'con la recomendacion de CP cuando dice se detecto en codigos similares que hacen
                'cosas distintas 
                If (.Item("15").Capturado = True) Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Cap2 is added as a plain amount on top of the priced part.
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
    ''' Cap1 counts days at the daily wage, and with a zero Cap1 the amount is Cap2. The amount is
    ''' fully exempt and is not added to PGR1. If not captured, the existing Total is still split as
    ''' exempt.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' A captured Cap1 sets Total, and Cap2 is then added whether or not the concept was captured.
    ''' The result goes to PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("16A").Capturado = True Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If

                'agrego para dejarlo en numero antes de dividirlo (por si acaso lo quieren mayor a un salario)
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
    ''' Same steps as 16A for concept 16B: Cap1 when captured, plus Cap2, added to PGR1 and fully
    ''' taxed.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("16B").Capturado = True Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If

                'agrego para dejarlo en numero antes de dividirlo (por si acaso lo quieren mayor a un salario)
                .Item("16B").Total += .Item("16B").Cap2

                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try

    End Function

    'FESTIVO TRABAJADO PARA LA CONSTANCIA
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Same steps as 16A for concept 17B: Cap1 when captured, plus Cap2, added to PGR1 and
        ' fully taxed.
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If

                .Item("17B").Total += .Item("17B").Cap2

                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is always recomputed as Cap1 days at double wage plus Cap2. Half is exempt up to 5
    ''' daily bases when Cap1 is under 2, or up to 10 otherwise. For example, base 100, wage 400 and
    ''' Cap1 1 give a total of 800, of which 400 is exempt. With Cap1 3 the total is 2400, half is
    ''' 1200, and 1000 is exempt.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Exento5 As Double

                    ' Despite its name, Exento5 holds a single daily base; the multiples of 5 and
                    ' 10 are applied below.
                    Exento5 = CDbl(IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0

                    If .Item("17").Cap1 < 2 Then
                        If ((.Item("17").Total / 2) > Exento5 * 5) Then
                            .Item("17").Exento = (Exento5 * 5)
                        Else
                            .Item("17").Exento = .Item("17").Total / 2              'Se le calcula el 50% del concepto
                        End If
                    Else
                        If ((.Item("17").Total / 2) > Exento5 * 10) Then
                            .Item("17").Exento = (Exento5 * 10)
                        Else
                            .Item("17").Exento = .Item("17").Total / 2              'Se le calcula el 50% del concepto
                        End If
                    End If

                    ' EX17 is assigned, not added to, so it holds only this concept's exempt
                    ' amount. p_10C reads 17's Exento afterwards.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rules as concept 17, applied to 18 and writing EX18. Its Exento also feeds the combined
    ''' check in p_10C.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Exento5 As Double

                    Exento5 = CDbl(IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then
                        If ((.Item("18").Total / 2) > Exento5 * 5) Then
                            .Item("18").Exento = (Exento5 * 5)
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If ((.Item("18").Total / 2) > Exento5 * 10) Then
                            .Item("18").Exento = (Exento5 * 10)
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
    ''' Cap2 days take priority and bypass the exclusion checks. Cap1 days are paid only when the
    ''' worker's type, department and job are not in the exclusion lists and neither rest day is
    ''' DOMINGO. Each day is priced at the daily wage times PrimaDominical and is exempt up to one
    ''' daily base per day. The amount is not added to PGR1.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim EXENTO_DOMINICAL As Double

        Try

            With mTRABAJADOR

                With mCONCEPTOS
                    ' Nothing typed and not captured means no change; the jump lands on the label
                    ' after End Try.
                    If (.Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False) Then GoTo salida
                    If (.Item("19").Cap2 <> 0) Then
                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        EXENTO_DOMINICAL = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        ' With 2 days, a wage of 1000, PrimaDominical 0.25 and base 100, the total
                        ' of 500 exceeds 200, so 200 is exempt and 300 is taxed. With a wage of
                        ' 400 the total of 200 is fully exempt.
                        If .Item("19").Total > (EXENTO_DOMINICAL * .Item("19").Cap2) Then
                            .Item("EX19").Total = (EXENTO_DOMINICAL * .Item("19").Cap2)
                            .Item("19").Exento = (EXENTO_DOMINICAL * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf (.Item("19").Cap1 <> 0) Then

                        ' The search looks for ",key," within the parameter text as stored. An
                        ' excluded worker has Capturado cleared and keeps the previous Total.
                        If (InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0) Then
                            .Item("19").Capturado = False
                            GoTo salida
                        End If

                        If (InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0) Then
                            .Item("19").Capturado = False
                            GoTo salida
                        End If

                        If (InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0) Then
                            .Item("19").Capturado = False
                            GoTo salida
                        End If

                        ' Workers whose rest day falls on Sunday get no premium through the Cap1
                        ' path.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            GoTo salida
                        End If

                        .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical)
                        EXENTO_DOMINICAL = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        If .Item("19").Total > (EXENTO_DOMINICAL * .Item("19").Cap1) Then
                            .Item("EX19").Total = (EXENTO_DOMINICAL * .Item("19").Cap1)
                            .Item("19").Exento = (EXENTO_DOMINICAL * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

' Reached from any exclusion or from the empty case; the function then returns Nothing.
salida:

    End Function

    ''' <summary>
    ''' A captured Cap1 pays that many days and copies the count into DVAC.Cap1; with a zero Cap1
    ''' the amount is Cap2. When not captured, the amount falls back to DVAC.Total days, which is
    ''' recorded in Cap1. The amount is added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If (.Item("20").Capturado = True) Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = (.Item("20").Cap1 * mTRABAJADOR.SueldoDiario)

                            .Item("DVAC").Cap1 = .Item("20").Cap1

                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    ElseIf (.Item("DVAC").Total > 0) Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function


End Class
