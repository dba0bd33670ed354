' Computes one worker's payroll concepts for overtime, compensations, worked holidays, worked rest
' days and Sunday premium, writing Total, Exento and Gravado into the concept collection keyed by
' concept code. Most public methods take a captured amount or day count from Cap1/Cap2 and derive
' Total from it and the worker's SueldoDiario. Where part is exempt, they split Total using a
' daily limit chosen between gPARAMS02.UMA_Diario and gPARAMS02.SalarioMinimoDf. Several add their
' Total into the running PGR1 concept and their exempt part into EX-prefixed accumulators, and
' p_10C reads the exemptions already set on concepts 10, 17 and 18, so those must be filled first.
' The two private helpers return a five-slot split array instead of writing to the collection, and
' every method reports exceptions in a message box rather than raising them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.CALCULO.REGLAS

Partial Public Class CLS_CRYSTAL_LANRANIA_512 : Implements I_FORMULARIO

#Region "FORMULAS DE NOMINA"

    ''' <summary>
    ''' Splits double pay for Dias worked rest days into slots: r(0) total, r(1) exempt now, r(2)
    ''' taxed, r(3) exempt accumulated including AcumEx; r(4) is left at 0. The limit is five daily
    ''' UMA or minimum-wage amounts per counted day (nExentos). Returns all zeros when Dias is not
    ''' positive, and Nothing if an exception is caught.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double,
                                  ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim r() = New Double(4) {}
        Dim _Trabajador As CLS_TRABAJADORc
        Dim vExento As Double
        Try
            _Trabajador = mTRABAJADOR

            If Dias > 0 Then

                ' With a daily base of 100 and nExentos 1, vExento = 100 * 5 * 1 = 500.
                vExento = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos

                ' Days worked are paid at double the daily wage, e.g. 500 * 2 * 1 = 1000.
                r(0) = _Trabajador.SueldoDiario * 2 * Dias

                ' The low-wage test always compares against SalarioMinimoDf, even when ExentoUMA
                ' picks the UMA for the limit; such workers get the whole amount exempt and r(2)
                ' stays 0.
                If _Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    r(1) = r(0)
                    r(3) = r(0)
                Else
                    ' Otherwise half the pay is exempt up to vExento: 1000 / 2 = 500 is not above
                    ' 500, so 500 is exempt and 500 taxed.
                    If r(0) / 2 <= vExento Then
                        r(1) = r(0) / 2
                        r(2) = r(0) / 2
                        r(3) = r(0) / 2
                    Else
                        r(1) = vExento
                        r(2) = r(0) - vExento
                        r(3) = vExento
                    End If
                End If
                ' Applies the limit to what earlier amounts already used: with AcumEx 200 the sum
                ' 700 exceeds 500, so r(1) drops to the remaining 300 (floored at 0) and r(3) is
                ' capped at 500.
                If AcumEx + r(3) > vExento Then
                    r(1) = vExento - AcumEx
                    If r(1) < 0 Then r(1) = 0
                    r(3) = vExento
                Else
                    r(3) = AcumEx + r(3)
                End If
            End If
            Return r

        Catch ex As System.Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same split as SUB_DESCANSO_, except the caller's nExentos is replaced by Dias rounded up to
    ''' a whole number of days.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double,
                                  ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim r() = New Double(4) {}
        Dim _Trabajador As CLS_TRABAJADORc
        Dim vExento As Double
        Try
            _Trabajador = mTRABAJADOR

            If Dias > 0 Then
                Dim UMA_SMG As Double
                UMA_SMG = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Rounds Dias up: 2.5 gives Fix 2 plus 1 = 3, while 2.0 stays 2.
                nExentos = IIf(Dias - CDbl(Fix(CDec(Dias))) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))

                ' With a base of 100 and 3 counted days the limit is 100 * 5 * 3 = 1500.
                vExento = UMA_SMG * 5 * nExentos

                r(0) = _Trabajador.SueldoDiario * 2 * Dias

                If _Trabajador.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    r(1) = r(0)
                    r(3) = r(0)
                Else
                    If r(0) / 2 <= vExento Then
                        r(1) = r(0) / 2
                        r(2) = r(0) / 2
                        r(3) = r(0) / 2
                    Else
                        r(1) = vExento
                        r(2) = r(0) - vExento
                        r(3) = vExento
                    End If
                End If
                If AcumEx + r(3) > vExento Then
                    r(1) = vExento - AcumEx
                    If r(1) < 0 Then r(1) = 0
                    r(3) = vExento
                Else
                    r(3) = AcumEx + r(3)
                End If
            End If
            Return r

        Catch ex As System.Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 10A: a captured Cap1 replaces Total, otherwise the Total already in the collection
    ''' is kept; the whole amount is taxed and added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' PGR1 is accumulated with +=, so calling this twice in one calculation would
                ' count 10A twice.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Fixed overtime hours (10C), only when captured: Cap1 hours are paid at twice the hourly rate
    ''' SueldoDiario / 7, e.g. 3 * (700 / 7) * 2 = 600. Unlike 10A it adds nothing to PGR1, only to
    ''' EX10 and EXEN.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("10C").Capturado Then
                        .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                        .Item("10C").Exento = 0
                        .Item("10C").Gravado = 0
                        ' AplicaUma is compared to the text "SI"; any other value selects
                        ' SalarioMinimoDf.
                        Dim UMA_SMG As Double = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim ExentoT As Double = UMA_SMG * 5
                        ' A zero Total leaves Exento and Gravado at 0 and skips the EX10/EXEN
                        ' accumulation.
                        If .Item("10C").Total = 0 Then Exit Function
                        ' Here the low-wage test uses the chosen UMA_SMG value, unlike the private
                        ' helpers.
                        If mTRABAJADOR.SueldoDiario <= UMA_SMG Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half of Total is exempt up to five daily bases: with base 100 and
                            ' Total 600, 300 is exempt; with Total 1200, 500 is exempt and 700
                            ' taxed.
                            If .Item("10C").Total / 2 <= ExentoT Then
                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = ExentoT
                                .Item("10C").Gravado = .Item("10C").Total - ExentoT
                            End If
                            ' Exempt amounts already set on 10, 17 and 18 are read here; if
                            ' together they exceed the five-base limit, 10C loses its whole
                            ' exemption, not only the excess.
                            Dim acum10 As Double = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If acum10 > ExentoT Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If
                        End If
                        ' Accumulated with +=, so EX10 and EXEN collect exemptions from several
                        ' concepts.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento
                    End If
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 12 follows the 10A pattern: a captured Cap1 becomes Total, all of it taxed and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(
                       ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If

                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Executive compensation (13) for companies 001 to 005 only: a captured non-zero Cap1 is paid
    ''' as is, while an uncaptured concept, or one captured with Cap1 0 and Cap3 1, computes a 13%
    ''' provision on paid days for workers flagged COMP_EJECUTIVA. Nothing is added to PGR1.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(
                       ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Trabajador As CLS_TRABAJADORc
        Dim MIS_CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cDias As Double

        Dim vProvision, vProvisionSumaria As Double

        Dim DiasBaseSueldo As Double
        Dim DiasBaseVac, DiasBaseAusent As Double
        Dim Cap3 As Boolean = False

        Try
            With mPERIODO
                Trabajador = mTRABAJADOR
                MIS_CONCEPTOS = mCONCEPTOS

                Dim UMA_SMG As Double
                UMA_SMG = IIf(mCONCEPTOS.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario,
                              gPARAMS02.SalarioMinimoDf)

                cDias = .Dias
                vProvision = 0
                ' Clearing Total before any branch keeps a previous calculation's value from
                ' surviving an early exit, so other companies, unflagged workers and excluded
                ' departments or positions end with 0.
                MIS_CONCEPTOS.Item("13").Total = vProvision
                ' ClaveCompania is trimmed before comparing; for any other company Exento and
                ' Gravado are not touched.
                If Trabajador.ClaveCompania.Trim = "001" Or Trabajador.ClaveCompania.Trim = "002" _
                 Or Trabajador.ClaveCompania.Trim = "003" Or Trabajador.ClaveCompania.Trim = "004" _
                 Or Trabajador.ClaveCompania.Trim = "005" Then

                    If mCONCEPTOS.Item("13").Capturado Then
                        If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                            mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                            vProvision = mCONCEPTOS.Item("13").Total
                        ElseIf mCONCEPTOS.Item("13").Cap3 = 1 Then
                            Cap3 = True
                        Else
                            vProvision = 0
                            mCONCEPTOS.Item("13").Total = vProvision
                        End If
                    Else
                        Cap3 = True
                    End If

                    If Cap3 Then
                        ' Looks up the worker's extra-data row by trimmed key, doubling
                        ' apostrophes so a key containing one stays a valid literal in the filter
                        ' expression; only the first match is read.
                        Dim drsEX As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & Trabajador.Clave.Trim.Replace("'", "''") & "'")
                        Dim bolCompeje As Boolean = False

                        If drsEX.Length > 0 Then
                            ' A null or missing COMP_EJECUTIVA counts as not flagged.
                            bolCompeje = IIf(Not IsDBNull(drsEX(0)("COMP_EJECUTIVA")), drsEX(0)("COMP_EJECUTIVA"), False)
                        End If


                        If bolCompeje Then
                            ' The exclusion lists are comma-separated; spaces are stripped and
                            ' both sides wrapped in commas so only a whole code matches, e.g. "D1,
                            ' D2" becomes ",D1,D2," where "D1" matches ",D1," but "D10" does not.
                            ' A match exits with Total 0 and Exento/Gravado as they were.
                            If Trabajador.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & Trabajador.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If Trabajador.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & Trabajador.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            DiasBaseSueldo = MIS_CONCEPTOS.Item("DVIG").Total + MIS_CONCEPTOS.Item("DVAC").Total + MIS_CONCEPTOS.Item("SEPD").Total
                            DiasBaseVac = MIS_CONCEPTOS.Item("DVAC").Total + MIS_CONCEPTOS.Item("DIASC").Total + MIS_CONCEPTOS.Item("DPEND").Total
                            DiasBaseAusent = MIS_CONCEPTOS.Item("DAUS").Total

                            ' The effective day base is DVIG + DVAC + DIASC + DPEND - DAUS, plus
                            ' DIASO below, floored at 0; the sum two lines above is overwritten
                            ' here.
                            DiasBaseSueldo = MIS_CONCEPTOS.Item("DVIG").Total + DiasBaseVac - DiasBaseAusent

                            DiasBaseSueldo = DiasBaseSueldo + MIS_CONCEPTOS.Item("DIASO").Total
                            If DiasBaseSueldo <= 0 Then DiasBaseSueldo = 0

                            ' The ceiling reduces to UMA_SMG * 1.3 per day (ten daily bases at
                            ' 13%), and the provision is 13% of the daily wage per day. With wage
                            ' 1000, base 80 and 15 days the provision 1950 exceeds the ceiling
                            ' 1560, so 1560 is paid.
                            vProvisionSumaria = UMA_SMG * 10 * 30 * 0.13 / 30 * DiasBaseSueldo
                            vProvision = Trabajador.SueldoDiario * 0.13 * DiasBaseSueldo

                            If vProvision > vProvisionSumaria Then vProvision = vProvisionSumaria

                            ' The computed amount goes to Cap2 as well as Total; the captured Cap1
                            ' path leaves Cap2 unchanged.
                            MIS_CONCEPTOS.Item("13").Cap2 = vProvision
                            mCONCEPTOS.Item("13").Total = vProvision
                        End If
                    End If

                    ' Gravado takes vProvision rather than Total; both hold the same amount on
                    ' every path that reaches here.
                    MIS_CONCEPTOS.Item("13").Exento = 0
                    MIS_CONCEPTOS.Item("13").Gravado = vProvision
                End If

            End With


        Catch ex As System.Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 13A follows the 10A pattern, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(
                       ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Capturado Then
                    .Item("13A").Total = .Item("13A").Cap1
                End If

                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 14 takes Cap1 whenever it is non-zero, regardless of Capturado; with Cap1 0 the
    ''' existing Total is kept, taxed and added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(
                      ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
        Catch ex As System.Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Double shifts (15): Cap1 shifts at twice the daily wage plus Cap2 as a fixed extra, e.g. 2 *
    ''' (500 * 2) + 100 = 2100. A captured Cap1 of 0 forces the shift part to 0; uncaptured, the
    ''' same formula runs on whatever Cap1 holds.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(
                      ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch ex As System.Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FONACOT refund (16): when captured, Cap1 days pay Cap1 * SueldoDiario, otherwise the Cap2
    ''' amount is used; uncaptured keeps the existing Total. The whole Total is exempt and it is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(
                      ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
        Catch ex As System.Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16A: a captured Cap1 replaces Total, then Cap2 is added on top; fully taxed and
    ''' added to PGR1. 16B and 17B below work the same way.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(
                              ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                ' Cap2 is added after the Cap1 override, so an uncaptured concept adds Cap2 to
                ' whatever Total it already holds.
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    Public Function p_16B_COMPENSACION_TEMPORAL_(
                     ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    Public Function p_17B_FESTIVO_SINDICAL_(
                      ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked holidays (17): Total is Cap1 days at double wage plus Cap2, added to PGR1; half of it
    ''' is exempt, capped at five daily bases for fewer than two days and ten for two or more.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(
                      ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA_SMG As Double
                    UMA_SMG = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' ESTE ES UN CAMBIO - 07-04-2025

                    If .Item("17").Cap1 < 2 Then
                        ' With wage 600, Cap1 1 and Cap2 0, Total is 1200; half is 600, above 5 *
                        ' 100 = 500 with a base of 100, so 500 is exempt and 700 taxed.
                        If .Item("17").Total / 2 > UMA_SMG * 5 Then
                            .Item("17").Exento = UMA_SMG * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        ' With Cap1 2 the same wage gives 2400; half is 1200, above 10 * 100, so
                        ' 1000 is exempt and 1400 taxed.
                        If .Item("17").Total / 2 > UMA_SMG * 10 Then
                            .Item("17").Exento = UMA_SMG * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 is assigned, not accumulated, so it holds only this concept's
                    ' exemption.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked rest days (18) use the same formula and exemption tiers as concept 17, writing the
    ''' exempt part to EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(
                      ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim UMA_SMG As Double
                    UMA_SMG = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    '15 (0.25) 02-04-2025 - SE GENERA UN CAMBIO PARA QUE LA MITAD DE LOS DESCANSOS TRABAJADOS
                    ' ESTEN GRAVADOS

                    If .Item("18").Cap1 < 2 Then
                        ' Cap1 is compared as a number, so a fractional count such as 1.5 days
                        ' still falls in the five-base tier.
                        If .Item("18").Total / 2 > UMA_SMG * 5 Then
                            .Item("18").Exento = UMA_SMG * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If

                    Else

                        If .Item("18").Total / 2 > UMA_SMG * 10 Then
                            .Item("18").Exento = UMA_SMG * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If

                    End If

                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium (19): days times daily wage times gPARAMS02.PrimaDominical, exempt up to one
    ''' daily base per Sunday. A non-zero Cap2 takes precedence and skips the exclusion checks; Cap1
    ''' is used only when Cap2 is 0.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(
                      ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim vExento As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' With nothing captured and both inputs 0 the concept is left untouched.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then
                        Exit Function
                    End If

                    If .Item("19").Cap2 <> 0 Then
                        ' Cap2 2, wage 400 and premium 0.25 give 2 * 400 * 0.25 = 200.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        ' Exento_UMA is a Boolean here, where other concepts test AplicaUma
                        ' against "SI".
                        vExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The limit is one base per Sunday: 100 * 2 = 200; a Total of 200 is not
                        ' above it, so all 200 is exempt and Gravado is 0.
                        If .Item("19").Total > vExento * .Item("19").Cap2 Then
                            .Item("EX19").Total = vExento * .Item("19").Cap2
                            .Item("19").Exento = vExento * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr returns the match position and any non-zero value counts as True.
                        ' The raw parameter is searched for the code between commas, so a code
                        ' matches only when the list holds it with a comma on each side and no
                        ' spaces.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            ' Excluded workers get Capturado cleared and exit with Total, Exento
                            ' and EX19 as they were.
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' A worker whose first or second rest day is DOMINGO is treated like an
                        ' excluded one.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                        vExento = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Same one-base-per-day limit, counted on Cap1 days.
                        If .Item("19").Total > vExento * .Item("19").Cap1 Then
                            .Item("EX19").Total = vExento * .Item("19").Cap1
                            .Item("19").Exento = vExento * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

#End Region

End Class
