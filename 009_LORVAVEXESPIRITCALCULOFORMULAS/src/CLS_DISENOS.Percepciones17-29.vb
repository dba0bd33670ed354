' Computes the earned amount and its tax-exempt and taxable split for several income concepts of a
' worker's payroll: worked holidays, worked rest days, Sunday premium, vacations, vacation
' premium, a productivity award and other income. Each method reads the worker's daily wage, the
' captured inputs Cap1 to Cap3 and global parameters in gPARAMS02, then writes Total, Exento and
' Gravado back into the shared concept collection. The exempt amount is also mirrored into the
' matching "EX" item, and some methods add to the running "PGR1" and "EXEN" totals. Results travel
' only through that collection, not through the return value. The vacation premium in concept 21
' reads the vacation totals of concepts 20 and 20A, so those must be computed first.
Imports Minetra.DAO
Imports System.Windows.Forms
Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Worked holiday (concept 17), paid at double the daily wage. Cap1 is the number of days and
    ''' Cap2 is an extra amount added as is. The total is always recomputed, even when the concept
    ''' was not captured.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(
                                    ByVal mTRABAJADOR As [CLS_TRABAJADORc],
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' Each method has the same error handling: any exception is shown in a message box and
        ' swallowed, so the caller goes on with whatever fields were already written.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' The base is the daily UMA when the concept's AplicaUma is the text "SI",
                    ' otherwise the daily minimum wage. Any other text, including lowercase, falls
                    ' back to the minimum wage.
                    Dim mSALARIO_MINIMO As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: with 1 day, a daily wage of 500 and Cap2 = 0, Total = 1 × 500 × 2 +
                    ' 0 = 1000.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    ' The full amount is added to PGR1 before the exempt part is known, so PGR1
                    ' gets the gross total and not only the taxable part.
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0
                    ' Half the total is exempt, capped at 5 bases when fewer than 2 days are
                    ' captured and at 10 bases from 2 days up. Example: with a base of 100 and the
                    ' 1000 above, the half is 500, which does not exceed 5 × 100, so Exento = 500.
                    If .Item("17").Cap1 < 2 Then
                        'MENOR A 2 DIAS
                        If .Item("17").Total / 2 > mSALARIO_MINIMO * 5 Then
                            .Item("17").Exento = mSALARIO_MINIMO * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        'MAYOR ES IGUAL A 2 DIAS
                        If .Item("17").Total / 2 > mSALARIO_MINIMO * 10 Then
                            .Item("17").Exento = mSALARIO_MINIMO * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' The exempt part is mirrored into EX17 so later steps can read it from that
                    ' item.
                    .Item("EX17").Total = .Item("17").Exento
                    ' Gravado is always the remainder, so Exento + Gravado = Total.
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked rest day (concept 18). It uses the same double-wage rule and half-exempt caps as
    ''' concept 17, but it only recomputes the total when the concept is captured.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(
                                    ByVal mTRABAJADOR As [CLS_TRABAJADORc],
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mSALARIO_MINIMO As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' When the concept is not captured, the Total already in the item is kept and
                    ' only the exempt split below is recalculated from it.
                    If .Item("18").Capturado Then
                        ' Days in Cap1 take priority. A fixed amount in Cap2 is used only when
                        ' Cap1 is zero, and it is not doubled. Example: Cap1 = 0 and Cap2 = 750
                        ' gives Total = 750.
                        If .Item("18").Cap1 <> 0 Then
                            .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2
                        ElseIf .Item("18").Cap2 <> 0 Then
                            .Item("18").Total = .Item("18").Cap2
                        Else
                            'EN CASO DE SER CAPTURADO NO TIENE QUE AFECTAR EN NADA
                            .Item("18").Total = 0
                        End If
                    End If

                    ' The 5- or 10-base bracket still depends on Cap1, so a total taken from Cap2
                    ' with Cap1 = 0 always falls into the 5-base bracket.
                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        'MENOR A 2 DIAS
                        If .Item("18").Total / 2 > mSALARIO_MINIMO * 5 Then
                            .Item("18").Exento = mSALARIO_MINIMO * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        'MAYOR ES IGUAL A 2 DIAS
                        If .Item("18").Total / 2 > mSALARIO_MINIMO * 10 Then
                            .Item("18").Exento = mSALARIO_MINIMO * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    ' The split is mirrored into EX18. Unlike concept 17, nothing is added to PGR1
                    ' here.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium (concept 19): a percentage of the daily wage for each Sunday worked, exempt
    ''' up to one base per Sunday.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(
                                    ByVal mTRABAJADOR As [CLS_TRABAJADORc],
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Nothing is done when both inputs are zero and the concept is not captured.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' Days in Cap2 take priority and skip all the exclusion checks below.
                        ' Those checks run only on the Cap1 path.
                        If .Item("19").Cap2 <> 0 Then
                            'CAPTURADO POR DIAS
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Unlike concepts 17 and 18, the choice between UMA and minimum wage
                            ' here comes from the Boolean Exento_UMA.
                            Dim mSALARIO_MINIMO As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: 2 Sundays, a daily wage of 400 and PrimaDominical = 0.25
                            ' give Total = 200. With a base of 100 the cap is 200, and since 200
                            ' is not greater than 200, all of it is exempt.
                            If .Item("19").Total > mSALARIO_MINIMO * .Item("19").Cap2 Then
                                .Item("EX19").Total = mSALARIO_MINIMO * .Item("19").Cap2
                                .Item("19").Exento = mSALARIO_MINIMO * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        ' Before paying by Cap1 days, the worker is checked against exclusion
                        ' lists by worker type, department and job. Workers whose rest day is
                        ' Sunday are also excluded.
                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' The key is wrapped in commas and searched for inside the parameter
                            ' text. A list therefore matches only when it is written with a
                            ' leading and trailing comma, like ",A,B,". This also keeps "A" from
                            ' matching inside "AB".
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' An excluded worker has Capturado cleared and the method leaves at
                            ' once. Total, Exento and Gravado keep their previous values.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' The Cap1 path uses the same premium formula and per-Sunday exempt
                            ' cap as the Cap2 path above.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim mSALARIO_MINIMO As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > mSALARIO_MINIMO * .Item("19").Cap1 Then
                                .Item("EX19").Total = mSALARIO_MINIMO * .Item("19").Cap1
                                .Item("19").Exento = mSALARIO_MINIMO * .Item("19").Cap1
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

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacations (concept 20), fully taxable. Days come either from Cap1 or from the DVAC item.
    ''' </summary>
    Public Function p_20_VACACIONES_(
                                    ByVal mTRABAJADOR As [CLS_TRABAJADORc],
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' When captured, Cap1 gives days times the daily wage, and those days are
                    ' copied to DVAC.Cap1. If Cap1 is zero, Cap2 is taken as a fixed amount.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    ' When not captured, the total DVAC days, if positive, drive the amount. They
                    ' are also stored in Cap1 so the vacation premium can count them.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

                    ' If neither branch ran, the existing Total is kept and counted as fully
                    ' taxable.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium (concept 21). A captured value is priced directly; otherwise the method
    ''' dispatches on gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(
                                          ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                ' The premium's exempt cap is 15 daily bases, in UMA or minimum wage depending on
                ' Exento_UMA.
                Dim mSALARIO_MINIMO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' In the captured branch the annual accumulated exemption is not consulted, and
                ' EXEN is not increased. The three helpers called below do both.
                If .Item("21").Capturado Then
                    ' Example for Cap1 days: 10 days, a wage of 500 and f_pvaca = 25 give 10 × 500
                    ' × 0.25 = 1250.
                    If .Item("21").Cap1 <> 0 Then
                        '-----PROPESIONAL'-----
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)

                    ElseIf .Item("21").Cap2 <> 0 Then
                        '-----VOLUNTARIO'-----
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    ' A zero total leaves Exento, Gravado and EX21 as they were.
                    If .Item("21").Total <> 0 Then
                        If mSALARIO_MINIMO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mSALARIO_MINIMO
                            .Item("21").Exento = mSALARIO_MINIMO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    'DEPENDIENDO DEL TIPO DE PARAMETRIZACION SERA EL PROCESO DE PRIMA VACACIONAL
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        '------------PRIMA VACACIONAL PROPORCIONAL------------------
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        '------------PRIMA VACACIONAL ANIVERSARIO-------------------
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                        '------------PRIMA VACACIONAL CAPTURADO---------------------
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
''' <summary>
''' Proportional vacation premium: a percentage of the vacation amounts of concepts 20 and 20A,
''' exempt up to what is left of the yearly cap.
''' </summary>
Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(
                                                      ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                ' The yearly cap is 15 bases. The annual collection tells how much of it earlier
                ' periods already used.
                Dim mSALARIO_MINIMO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' When captured, the first nonzero of Cap1, Cap2 and Cap3 decides the formula:
                ' days priced at the wage and f_pvaca, a fixed amount, or a Cap3 percent of the 20
                ' + 20A totals.
                If .Item("21").Capturado Then

                    'EN ESTA PARTE SE TOMA EN CUENTA LO QUE EXISTA CHECK DE ALGUN CONCEPTO
                    If .Item("21").Cap1 <> 0 Then
                        '21/03/2017 SOLICITUDES DE PESONAL NE AA1 N62
                        '-----PROPESIONAL'-----
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        '-----VOLUNTARIO'-----
                    ElseIf .Item("21").Cap2 <> 0 Then
                        '-----PROPESIONAL(VOLUNATIARIO CON PROFESIONAL)-----
                        .Item("21").Total = .Item("21").Cap2
                    ' Example: vacation totals of 3000 and 0 with Cap3 = 25 give (3000 + 0) × 0.25
                    ' = 750.
                    ElseIf .Item("21").Cap3 <> 0 Then
                        '21/03/2017 SOLICITUDES DE PESONAL NE AA1 N62
                        '-----VOLUNATIARIO CON IMPORTES-----'
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        '-----IMPORTES-----
                        .Item("21").Total = 0
                    End If
                Else
                    '-------EN CASO DE QUE NO EXISTA NINGUNA PRIMA VACACIONAL CHECKEADA ENTONCES EL SISTEMA LO MISMO CALCULARA, SIN IMPORTAR LOS CAPITURADOS--------------
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    'IGUALAMOS EL NUMERO DE DIAS PARA QUE LUEGO CUANDO LLEGUE A LOS CALCULOS ESPECIALES PUEDADESCONTAR EL EXENTO ACUMULADO
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If


                ' With annual data present, the exemption is limited to the part of the yearly cap
                ' not yet used by EX21. Without it, the full 15-base cap applies to this payment
                ' alone.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim mCONCEPTOS_ANUALES As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim mEXENTO_DISPONIBLE As Double
                    ' In the first period of the year nothing is accumulated yet, so the whole cap
                    ' is available.
                    If mPERIODO.IsAnioInicio Then
                        mEXENTO_DISPONIBLE = mSALARIO_MINIMO
                    Else
                        ' When the accumulated EX21 equals the cap, compared as text, nothing is
                        ' left to exempt. Otherwise the remaining room is cap minus accumulated.
                        If mSALARIO_MINIMO.ToString = mCONCEPTOS_ANUALES.AcumuladoAnual.ToString Then
                            'MODIFICACION DE NOVIEMBRE 2012
                            mEXENTO_DISPONIBLE = 0
                        Else
                            mEXENTO_DISPONIBLE = mSALARIO_MINIMO - mCONCEPTOS_ANUALES.AcumuladoAnual
                        End If
                    End If


                    ' Accumulated amounts above the cap would give a negative remainder, so it is
                    ' clamped to zero.
                    If mEXENTO_DISPONIBLE < 0 Then
                        mEXENTO_DISPONIBLE = 0
                    End If

                    ' Example: a cap of 1500 with 1000 already used leaves 500. A premium of 750
                    ' then gives Exento = 500 and Gravado = 250.
                    If mEXENTO_DISPONIBLE > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If mEXENTO_DISPONIBLE > 0 Then
                            .Item("EX21").Total = mEXENTO_DISPONIBLE
                            ' In that partly exempt case the taxable excess, 250 in the example,
                            ' is also added to PGR1.
                            .Item("PGR1").Total += (.Item("21").Total - mEXENTO_DISPONIBLE)
                            .Item("21").Exento = mEXENTO_DISPONIBLE
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    If mSALARIO_MINIMO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mSALARIO_MINIMO
                        .Item("21").Exento = mSALARIO_MINIMO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' The exempt amount is added to the running EXEN total on every pass of this
                ' method, so calling it twice in one calculation adds it twice.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary vacation premium. It pays only in the period that contains the worker's hiring
    ''' anniversary, priced from the seniority table dbTIPOSINTEGRACION.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(
                                                       ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                Dim mDIAS_ANTIGUEDAD As Double = 0
                Dim mDIAS_VAC_PV As Integer = 0
                Dim mPorcentajePV As Integer = 0

                Dim mSALARIO_MINIMO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                'TENEMOS QUE SABER SI TIENE MAS DE UN AÑO DE ANTIGUEDAD EL TRABAJADOR
                '----------------------------------------------------------------
                Dim mFECHA_ANTIGUEDAD As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                ' Seniority runs from FechaIngreso, or from FechaAlta when FechaIngreso holds the
                ' empty date value. A 29 February anniversary is moved back one day in non-leap
                ' years so the anniversary text below parses as a real date.
                If Not mPERIODO.IsBisiesto And mFECHA_ANTIGUEDAD.Day.ToString = "29" And mFECHA_ANTIGUEDAD.Month.ToString = "2" Then
                    mFECHA_ANTIGUEDAD = mFECHA_ANTIGUEDAD.AddDays(-1)
                End If

                '----------------------------------------------------------------
                'COMO LA PRIMA VACACIONAL ES ANIVERSARIO
                ' DEBEMOS CHECAR CUANDO LE CORRESPONFE SU FECHA POR DIAS DE APLICACION
                'APLICAMOS LO SIGUIENTE SI ES MENOR A LA FECHA FINAL DEL PERIODO EN QUE SE ENCUENTRA
                '----------------------------------------------------------------
                Dim mFECHA_FIN As String = mFECHA_ANTIGUEDAD.Day.ToString & "/" & mFECHA_ANTIGUEDAD.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim()
                ' mFECHA_FIN is this year's anniversary, built as day/month/fiscal year text and
                ' turned into a date by CDate in the comparison below.
                Dim mFECHA_INICIO As Date
                Dim mFECHA_FINAL As Date
                Dim mVAL_PredsppPV As Boolean = False

                ' With frequency "PA" the window is the payroll period itself, and every period
                ' may pay.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    mFECHA_INICIO = mPERIODO.FechaInicial
                    mFECHA_FINAL = mPERIODO.FechaFinal
                    mVAL_PredsppPV = True
                End If

                ' With "IM" or "FM" the window is the whole accumulating month. The payment is
                ' allowed only in the month's first period for "IM", or its last period for "FM".
                ' Any other frequency leaves the flag False, and nothing is calculated.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mFECHA_INICIO = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    mFECHA_FINAL = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        mVAL_PredsppPV = True
                    End If

                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        mVAL_PredsppPV = True
                    End If
                End If


                ' Pays only when the seniority date is before the window start and the anniversary
                ' falls inside the window.
                If (mVAL_PredsppPV) And mFECHA_ANTIGUEDAD < mFECHA_INICIO And mFECHA_INICIO <= CDate(mFECHA_FIN) And mFECHA_FINAL >= CDate(mFECHA_FIN) Then

                    ' Years of service are counted up to two months before the period start: whole
                    ' 365-day years plus one. Example: 1100 days gives 3.01, truncated to 3, plus
                    ' 1 = 4.
                    mDIAS_ANTIGUEDAD = DateDiff(DateInterval.Day, mFECHA_ANTIGUEDAD, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    mDIAS_ANTIGUEDAD = Decimal.Truncate(mDIAS_ANTIGUEDAD)
                    mDIAS_ANTIGUEDAD = mDIAS_ANTIGUEDAD + 1
                    ' TENEMOS QUE CHECAR CUANDO LLEGA A SU FECHA DE APLICACION DE PRIMA VACACIONAL ANIVERSARIO
                    Dim mRS_DIASApli() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mDIAS_ANTIGUEDAD & "'")

                    ' The first matching row for the worker type and seniority gives the vacation
                    ' days and the premium percentage. With no row, both stay 0 and the premium is
                    ' 0.
                    If mRS_DIASApli.Length > 0 Then
                        '------VACACIONES
                        mDIAS_VAC_PV = mRS_DIASApli(0).Item("dias_vacaciones")
                        '------PORCENTAJE
                        mPorcentajePV = mRS_DIASApli(0).Item("porcentaje_prima")
                    End If

                    'DEACUERDO A ANTIGUEDAD CALCULAMOS LA PRIMA VACACIONAL
                    .Item("21").Total = mDIAS_VAC_PV * mTRABAJADOR.SueldoDiario * (mPorcentajePV / 100)
                    ' The days are stored in Cap1 for later steps.
                    .Item("21").Cap1 = mDIAS_VAC_PV

                    ' For company key 009, the yearly premium is turned into a daily part in Cap3,
                    ' then multiplied by a day count. That count runs from a fixed start date to
                    ' the anniversary in the current calendar year.
                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                        .Item("21").Cap3 = .Item("21").Total / 365 'DE ACUERDO A SS SE CALCULA DE ACUERDO A SUS DIAS
                        ' The And with the Boolean is bitwise: True acts as -1 and keeps the day
                        ' count, while False acts as 0. So the premium becomes 0 when the period
                        ' ends before that anniversary.
                        Dim mDIAS_COMPANIA As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFECHA_ANTIGUEDAD.Day.ToString & "/" & mFECHA_ANTIGUEDAD.Month.ToString & "/" & Date.Now.Year)) And (mPERIODO.FechaFinal >= CDate(mFECHA_ANTIGUEDAD.Day.ToString & "/" & mFECHA_ANTIGUEDAD.Month.ToString & "/" & Date.Now.Year))
                        .Item("21").Total = .Item("21").Cap3 * mDIAS_COMPANIA

                    End If
                    ' The annual exemption logic is the same as in the proportional method, except
                    ' that the excess is not added to PGR1 in this branch.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim mCONCEPTOS_ANUALES As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        Dim mEXENTO_DISPONIBLE As Double

                        If mPERIODO.IsAnioInicio Then
                            mEXENTO_DISPONIBLE = mSALARIO_MINIMO
                        Else
                            If mSALARIO_MINIMO.ToString.Trim = mCONCEPTOS_ANUALES.AcumuladoAnual.ToString.Trim Then
                                'MODIFICACION DE NOVIEMBRE 2012
                                mEXENTO_DISPONIBLE = 0
                            Else
                                mEXENTO_DISPONIBLE = mSALARIO_MINIMO - mCONCEPTOS_ANUALES.AcumuladoAnual
                            End If

                        End If

                        If mEXENTO_DISPONIBLE < 0 Then
                            mEXENTO_DISPONIBLE = 0
                        End If

                        If mEXENTO_DISPONIBLE > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If mEXENTO_DISPONIBLE > 0 Then
                                .Item("EX21").Total = mEXENTO_DISPONIBLE
                                .Item("21").Exento = mEXENTO_DISPONIBLE
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mEXENTO_DISPONIBLE = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual data the 15-base cap applies to this payment alone, and
                        ' any excess goes to PGR1.
                        If .Item("21").Total > mSALARIO_MINIMO Then
                            .Item("EX21").Total = mSALARIO_MINIMO
                            .Item("PGR1").Total += .Item("21").Total - mSALARIO_MINIMO
                            .Item("21").Exento = mSALARIO_MINIMO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' This runs even when no anniversary was paid, so whatever EX21 already holds is
                ' added to EXEN.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured vacation premium: priced from Cap1 days and a Cap2 percentage, or taken from Cap3
    ''' as an amount, then split against the yearly cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(
                                                  ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                Dim mSALARIO_MINIMO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' A nonzero Cap3 triggers the calculation even when the concept is not marked
                ' captured. If neither holds, the existing Total is split as it is.
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    ' Both Cap1 and Cap2 must be nonzero to use the formula. Example: 12 days, a
                    ' wage of 500 and Cap2 = 25 give 1500. Otherwise Cap3 is the amount.
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        'TOTAL PRIMA VACACALCULO LEGAL
                        '      =(DíasVACAS* SueldoDiario )*PorciónPrima
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If

                End If

                ' The remaining room is simply cap minus accumulated EX21, with no text comparison
                ' as in the other variants.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim mCONCEPTOS_ANUALES As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim mEXCEDENTE_PRIMA_VACACIONAL_CAPTURADA As Double
                    If mPERIODO.IsAnioInicio Then
                        mEXCEDENTE_PRIMA_VACACIONAL_CAPTURADA = mSALARIO_MINIMO
                    Else
                        mEXCEDENTE_PRIMA_VACACIONAL_CAPTURADA = mSALARIO_MINIMO - mCONCEPTOS_ANUALES.AcumuladoAnual
                    End If

                    ' Example: a cap of 1500 with 1600 already used gives -100, which is clamped
                    ' to 0, so the whole premium is taxable.
                    If mEXCEDENTE_PRIMA_VACACIONAL_CAPTURADA < 0 Then
                        mEXCEDENTE_PRIMA_VACACIONAL_CAPTURADA = 0
                    End If

                    If mEXCEDENTE_PRIMA_VACACIONAL_CAPTURADA > .Item("21").Total Then

                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mEXCEDENTE_PRIMA_VACACIONAL_CAPTURADA
                        .Item("21").Exento = mEXCEDENTE_PRIMA_VACACIONAL_CAPTURADA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If mSALARIO_MINIMO > .Item("21").Total Then

                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else

                        .Item("EX21").Total = mSALARIO_MINIMO
                        .Item("21").Exento = mSALARIO_MINIMO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity award (concept 22): when captured, Cap1 is the amount. It is always fully
    ''' taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(
                                  ByVal mTRABAJADOR As [CLS_TRABAJADORc],
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                ' When not captured, the Total already in the item is kept.
                If .Item("22").Capturado Then

                    .Item("22").Total = .Item("22").Cap1

                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other income (concept 29): same rule as concept 22. When captured, Cap1 is the amount, and
    ''' the whole total is taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(
                                             ByVal mTRABAJADOR As [CLS_TRABAJADORc],
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("29").Capturado Then

                    .Item("29").Total = .Item("29").Cap1

                End If

                ' Exento is forced to zero, so Gravado equals Total whether or not a value was
                ' captured.
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

End Class
