' Calculates payroll earnings for a set of concept keys in a shared concepts collection. The p_
' functions read a concept's captured inputs (Capturado, Cap1, Cap2) and the worker's
' SueldoDiario, set its Total, and split that into Exento and Gravado. Many also add their Total
' into PGR1, and some write exempt accumulators (EX10, EX17, EX18, EX19, EXEN), so the calls must
' run in order and only once per worker: 10C reads the exempt amounts already computed for 10, 17
' and 18, and 20 and 20A read or set DVAC and concept 21. Exemption caps are multiples of
' gPARAMS02's UMA or minimum daily wage. Errors are only shown in a message box.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms
Imports CONSTRUCT_BDTEMPORAL.MOD_FUNCTIONS
Imports System.Data
Imports System.Data.SqlClient
Imports LORVAVEX.CALCULO.NOMINA
Imports LORVAVEX.MODULO.CALCULOS


Partial Public Class CLS_TORLERA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits double pay for worked holidays into exempt and taxed parts. The result array holds: 0
    ''' = total (SueldoDiario x 2 x Dias), 1 = exempt, 2 = taxed, and 3 = the running exempt amount
    ''' including AcumEx. Example: SueldoDiario 400, Dias 2.5, minimum 100, AcumEx 800. The total is
    ''' 2000 and the limit is 1500, so half (1000) would be exempt. But 800 + 1000 exceeds 1500, so
    ''' the exempt part becomes 700, the taxed part 1300, and the running amount 1500. If Dias is 0
    ''' or less, all elements stay 0. On an exception the function returns Nothing.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
    ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim retVal(4) As Double
        Try

            With mTRABAJADOR

                Dim LimiteExento As Double

                If Dias > 0 Then

                    Dim SueldoMinimo As Double

                    ' ExentoUMA chooses whether the cap is measured in UMA or in minimum wage. The
                    ' low-wage test further down always compares against the minimum wage.
                    SueldoMinimo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The passed-in nExentos is ignored and recomputed as Dias rounded up. For
                    ' example, 2.5 days gives 3, so the cap counts a started day as a whole one.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    LimiteExento = SueldoMinimo * 5 * nExentos

                    retVal(0) = .SueldoDiario * 2 * Dias

                    ' At or below the minimum wage, the whole amount is exempt. Element 2 stays 0,
                    ' and element 3 starts from the full amount before the accumulated cap check
                    ' below.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        '-----------------------------------------------
                        '-- MODIFICADO EL 30 ENE 2019 YA QUE LOS     --
                        '-- EXENTOS OCUPADOS PARA CALCULAR EL LIMITE  --
                        '-- EXENTO DEBEN SER RESTADOS DEBIDO A QUE    --
                        '-- SI SE RESTAN LOS QUE SON EXENTOS CON LOS --
                        '-- CONCEPTOS CONDICIONADOS SON PROPORCIONA- --
                        '-- LES PORQUE LA ACUMULACION DE LOS CONCEP  --
                        '-- TOS CONDICIONADOS ES DIFERENTE.          --
                        '-----------------------------------------------
                        retVal(1) = retVal(0)
                        retVal(3) = retVal(0)
                    Else
                        ' Above the minimum wage, half of the double pay is exempt as long as that
                        ' half fits within LimiteExento. Any excess over the cap becomes taxable.
                        If retVal(0) / 2 <= LimiteExento Then
                            retVal(1) = retVal(0) / 2
                            retVal(2) = retVal(0) / 2
                            retVal(3) = retVal(0) / 2
                        Else
                            retVal(1) = LimiteExento
                            retVal(2) = retVal(0) - LimiteExento
                            retVal(3) = LimiteExento
                        End If
                    End If

                    ' This applies the cap to the exempt amount from previous calls (AcumEx) as
                    ' well. The exempt part is whatever room is left, never less than 0, and the
                    ' running amount is clamped to the limit.
                    If AcumEx + retVal(3) > LimiteExento Then
                        retVal(1) = LimiteExento - AcumEx

                        If retVal(1) < 0 Then retVal(1) = 0

                        retVal(2) = retVal(0) - retVal(1)

                        retVal(3) = LimiteExento

                    Else
                        retVal(3) = AcumEx + retVal(3)
                    End If

                End If

            End With

            Return retVal

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 10A is fully taxable. When captured, Cap1 is taken as the amount. Otherwise the
    ''' Total already held is kept, and that value is still added to PGR1.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, _
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
    As Object
        Try
            With mCONCEPTOS

                If .Item("10A").Capturado = True Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                '00 ACUMULACION DEL GRAVADO PARA CALCULAR EL IMSS Y EL ISPT

                .Item("PGR1").Total += .Item("10A").Total

                ' Exento is forced to 0, so Gravado equals Total.
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed overtime hours for concept 10C. The hourly value is SueldoDiario / 7, paid double.
    ''' Example: SueldoDiario 350 and Cap1 3 give 3 x 50 x 2 = 300. Nothing happens unless 10C is
    ''' captured. Unlike most concepts here, it adds nothing to PGR1. Its exempt part is added to
    ''' EX10 and EXEN instead.
    ''' </summary>
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) _
    As Object

        Try

            With mCONCEPTOS

                If .Item("10C").Capturado = True Then

                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim SueldoMinimo As Double

                    ' AplicaUma "SI" measures the cap in UMA; any other value uses the minimum
                    ' wage. The limit is 5 of those daily units.
                    SueldoMinimo = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim LimiteExento As Double = SueldoMinimo * 5


                    If .Item("10C").Total <> 0 Then


                        ' A worker earning no more than the chosen minimum gets the whole amount
                        ' exempt, and the shared cap check below is skipped.
                        If mTRABAJADOR.SueldoDiario <= SueldoMinimo Then

                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0

                        Else

                            ' Half of the amount is exempt, up to the five-unit limit. Example:
                            ' with the minimum at 100 and a Total of 300, 150 is exempt and 150 is
                            ' taxed.
                            If .Item("10C").Total / 2 <= LimiteExento Then

                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2

                            Else

                                .Item("10C").Exento = LimiteExento
                                .Item("10C").Gravado = .Item("10C").Total - LimiteExento

                            End If

                            Dim mExentoAcum As Double

                            ' Concepts 10, 17 and 18 share the same five-unit cap. Their Exento
                            ' values must already be computed before this runs, or the cap is not
                            ' reduced by them.
                            mExentoAcum = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento

                            ' If the combined exempt amount would pass the cap, 10C keeps only
                            ' what is left, never below 0, and the rest becomes taxable. Example:
                            ' limit 500, prior exempt 400, 10C exempt 150. The result is 100
                            ' exempt.
                            If mExentoAcum + .Item("10C").Exento > LimiteExento Then
                                .Item("10C").Exento = LimiteExento - mExentoAcum
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                            End If

                        End If


                        ' EX10 and EXEN use +=, so calling this twice for the same worker counts
                        ' the exempt amount twice.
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
    ''' Concept 12 is fully taxable. A captured Cap1 replaces Total. Otherwise the existing Total is
    ''' kept. Either way, that Total is added to PGR1.
    ''' </summary>
    Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
             As Object
        Try

            With mCONCEPTOS
                If .Item("12").Capturado = True Then
                    .Item("12").Total = .Item("12").Cap1
                End If

                '00 ACUMULACION DEL GRAVADO PARA CALCULAR EL IMSS Y EL ISPT

                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 13 is fully taxable but is not added to PGR1. A captured Cap1 of zero does not clear
    ''' a Total that was already set.
    ''' </summary>
    Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
    As Object
        Try

            With mCONCEPTOS

                If mCONCEPTOS.Item("13").Capturado = True Then

                    If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                        mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                    End If

                End If

                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 13A is handled like 12: a captured Cap1 becomes Total, the whole amount goes into
    ''' PGR1, and it is fully taxable.
    ''' </summary>
    Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
         As Object
        Try

            With mCONCEPTOS

                If .Item("13A").Capturado = True Then

                    .Item("13A").Total = .Item("13A").Cap1

                End If

                '00 ACUMULACION DEL GRAVADO PARA CALCULAR EL IMSS Y EL ISPT

                .Item("PGR1").Total += .Item("13A").Total


                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' There is no Capturado check here. Any nonzero Cap1 replaces Total, and a zero Cap1 leaves
    ''' the previous Total in place before it is added to PGR1.
    ''' </summary>
    Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
    As Object
        Try

            With mCONCEPTOS

                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total() = .Item("14").Cap1
                End If

                '00 ACUMULACION DEL GRAVADO PARA CALCULAR EL IMSS Y EL ISPT

                .Item("PGR1").Total += .Item("14").Total


                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Double shifts pay Cap1 shifts at twice SueldoDiario. Example: Cap1 1.5 and SueldoDiario 300
    ''' give 900, and Cap2 is then added as an extra amount. The whole result goes into PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
    As Object
        Try

            With mCONCEPTOS

                ' When the concept is captured with Cap1 = 0, Total is set to 0 and only Cap2
                ' remains. When it is not captured, the same formula still runs from Cap1.
                If .Item("15").Capturado = True Then

                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If

                Else

                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)

                End If

                .Item("15").Total += .Item("15").Cap2


                '00 ACUMULACION DEL GRAVADO PARA CALCULAR EL IMSS Y EL ISPT

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16 is fully exempt and is not added to PGR1. When captured, a nonzero Cap1 counts as
    ''' days at SueldoDiario. Otherwise Cap2 is taken as the amount. When not captured, the prior
    ''' Total is kept and still marked exempt.
    ''' </summary>
    Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
    As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("16").Capturado = True Then

                        If .Item("16").Cap1 <> 0 Then
                            .Item("16").Total = .Item("16").Cap1 * (mTRABAJADOR.SueldoDiario)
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
    ''' Concept 16A pays Cap1 hours at double an eighth of SueldoDiario. Example: SueldoDiario 400
    ''' and Cap1 3 give 3 x 50 x 2 = 300.
    ''' </summary>
    Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, _
      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
    As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("16A").Capturado = True Then
                        .Item("16A").Total = .Item("16A").Cap1 * (mTRABAJADOR.SueldoDiario / 8) * 2
                    End If

                    ' Cap2 is added on every call, even when the concept is not captured. In that
                    ' case it adds to whatever Total was already there, so repeated calls keep
                    ' growing the amount.
                    .Item("16A").Total += .Item("16A").Cap2


                    '00 ACUMULACION DEL GRAVADO PARA CALCULAR EL IMSS Y EL ISPT

                    .Item("PGR1").Total += .Item("16A").Total

                    .Item("16A").Exento = 0
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, concept 16B takes Cap1 as its base. Cap2 is always added with +=. The sum
    ''' goes to PGR1 and is fully taxable.
    ''' </summary>
    Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
 ByVal mPERIODO As CLS_PERIODO, _
 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
As Object
        Try

            With mCONCEPTOS
                'CALCULOS B - COMPENSACION TEMPORAL

                If .Item("16B").Capturado = True Then
                    .Item("16B").Total = .Item("16B").Cap1

                End If

                .Item("16B").Total += .Item("16B").Cap2

                '00 ACUMULACION DEL GRAVADO PARA CALCULAR EL IMSS Y EL ISPT

                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 17B follows the same pattern as 16B: captured Cap1, plus Cap2, added to PGR1, fully
    ''' taxable.
    ''' </summary>
    Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, _
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
As Object
        Try

            With mCONCEPTOS

                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If

                .Item("17B").Total += .Item("17B").Cap2

                '00 ACUMULACION DEL GRAVADO PARA CALCULAR EL IMSS Y EL ISPT

                .Item("PGR1").Total += .Item("17B").Total

                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked holidays: Total is always rebuilt as Cap1 days at double SueldoDiario plus Cap2,
    ''' whatever Capturado says. The whole Total, including the exempt part, goes into PGR1.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                        As Object
        Try

            With (mTRABAJADOR)
                With mCONCEPTOS

                    Dim LimiteExento_A As Double

                    LimiteExento_A = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2

                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0
                    ' Half of the Total is exempt, capped at 5 units of UMA or minimum wage when
                    ' Cap1 is below 2, and 10 units otherwise. Example: minimum 100 and
                    ' SueldoDiario 500. Cap1 1 gives Total 1000 and exempt 500. Cap1 2 gives Total
                    ' 2000, half 1000, which equals the 10-unit cap, so exempt is 1000.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > LimiteExento_A * 5 Then
                            .Item("17").Exento = LimiteExento_A * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If

                    Else
                        If .Item("17").Total / 2 > LimiteExento_A * 10 Then
                            .Item("17").Exento = LimiteExento_A * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is assigned rather than added to, so it holds only this concept's
                    ' exempt amount. 10C later reads 17's Exento for its shared cap.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked rest days use the same rules as concept 17: Total is Cap1 days at double pay plus
    ''' Cap2, half is exempt with a 5- or 10-unit cap depending on whether Cap1 is below 2, and the
    ''' exempt amount goes to EX18. 10C reads it later.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                     As Object
        Try

            With (mTRABAJADOR)

                With mCONCEPTOS
                    'CALCULOS B - DESCANSOTRABAJADO

                    Dim LimiteExento_A As Double

                    LimiteExento_A = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2

                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > LimiteExento_A * 5 Then
                            .Item("18").Exento = LimiteExento_A * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > LimiteExento_A * 10 Then
                            .Item("18").Exento = LimiteExento_A * 10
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
    ''' Sunday premium is paid as days x SueldoDiario x gPARAMS02.PrimaDominical. Each day exempts
    ''' up to one unit of UMA or minimum wage. It is not added to PGR1. If neither Cap1 nor Cap2 is
    ''' nonzero and the concept is not captured, nothing is computed.
    ''' </summary>
    Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                As Object
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        ' A nonzero Cap2 is treated as True and takes priority over Cap1. This
                        ' branch skips the worker-type, department, position and rest-day
                        ' exclusions below.
                        If .Item("19").Cap2 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim LimiteExento_A As Double
                            LimiteExento_A = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Example: SueldoDiario 400, premium factor 0.25 and Cap2 2 give a
                            ' Total of 200. The cap is 100 x 2 = 200, which is not exceeded, so
                            ' all 200 is exempt.
                            If .Item("19").Total > (LimiteExento_A * .Item("19").Cap2) Then
                                .Item("EX19").Total = LimiteExento_A * .Item("19").Cap2
                                .Item("19").Exento = LimiteExento_A * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else

                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' Each exclusion list is searched for the value wrapped in commas. An
                            ' entry matches only if the list text also has commas around it,
                            ' including at its start and end. A match clears Capturado and exits,
                            ' leaving Total, Exento and EX19 unchanged.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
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

                            ' Workers whose rest day 1 or 2 is DOMINGO get no premium from Cap1.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' The same formula and per-day cap as the Cap2 branch apply here,
                            ' using Cap1 days.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim LimiteExento_A As Double
                            LimiteExento_A = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > (LimiteExento_A * .Item("19").Cap1) Then
                                .Item("EX19").Total = LimiteExento_A * .Item("19").Cap1
                                .Item("19").Exento = LimiteExento_A * .Item("19").Cap1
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
    ''' Vacation pay is fully taxable and goes into PGR1. When captured, a nonzero Cap1 is paid as
    ''' days at SueldoDiario and copied to DVAC.Cap1. Otherwise Cap2 is taken as the amount.
    ''' </summary>
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
        As Object
        Try

            With (mTRABAJADOR)
                With mCONCEPTOS

                    If .Item("20").Capturado = True Then

                        If .Item("20").Cap1 <> 0 Then

                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario

                            .Item("DVAC").Cap1 = .Item("20").Cap1

                        Else
                            .Item("20").Total = .Item("20").Cap2

                        End If

                    Else

                        ' When not captured, the day count comes from DVAC.Total and is written
                        ' back to Cap1. If DVAC.Total is not positive, the Total already held is
                        ' kept.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If

                    End If

                    '00 ACUMULACION DEL GRAVADO PARA CALCULAR EL IMSS Y EL ISPT
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues vacation pay per payroll day. It looks up the annual vacation days for the worker
    ''' type and service year, divides them by 365, and multiplies by the period's payroll days
    ''' (DNOM + DPEND, plus one in some cases) and SueldoDiario. The result is fully taxable but is
    ''' not added to PGR1.
    ''' </summary>
    Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
    As Object
        Try

            With mCONCEPTOS
                With mTRABAJADOR

                    With mPERIODO


                        Dim NumDiasMes, NumAnios, Antiguedad As Integer

                        ' The month length comes from the period's start date, not its end date.
                        NumDiasMes = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        Dim AplicaQuincena As Integer = 0

                        ' One extra day is paid only when every one of these holds: the month has
                        ' 31 days, the period category starts with Q, the period closes the month,
                        ' the worker type starts with C, and PagoConfianza is on.
                        If NumDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            AplicaQuincena = 1
                        End If

                        ' The completed years plus one give the current service year. Someone
                        ' hired in December whose period ends the next January has completed
                        ' none, so NumAnios is 1.
                        NumAnios = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        ' Single quotes in the worker type are doubled so that the
                        ' DataTable.Select filter stays a valid literal. The service year is
                        ' compared as text against the antiguedad column.
                        Dim FilasJJ() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & NumAnios & "'")

                        Dim DiasVacaciones As Double = 0
                        Dim NumeroAnios As Double
                        Dim PorcentajePrima As Double
                        ' If no row matches, DiasVacaciones stays 0, so both 21 and 20A get a zero
                        ' amount.
                        If FilasJJ.Length > 0 Then
                            NumeroAnios = CInt(FilasJJ(0).Item("dias_vacaciones"))
                            PorcentajePrima = CDbl(FilasJJ(0).Item("porcentaje_prima"))

                            ' This gives the vacation days earned per calendar day. Example: 12
                            ' days / 365 is about 0.03288.
                            DiasVacaciones = CDbl(NumeroAnios / 365)
                        End If

                        ' Concept 21 is marked as captured with the same per-day rate, so any
                        ' later calculation for 21 treats it as captured input.
                        mCONCEPTOS.Item("21").Cap1 = DiasVacaciones
                        mCONCEPTOS.Item("21").Capturado = True


                        mCONCEPTOS.Item("20A").Cap1 = DiasVacaciones

                        ' Example: a rate of 0.03288 times (DNOM 15 + DPEND 0 + AplicaQuincena 1)
                        ' is about 0.526 days. At a SueldoDiario of 500, that pays about 263.01.
                        mCONCEPTOS.Item("20A").Total = DiasVacaciones * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + AplicaQuincena) * mTRABAJADOR.SueldoDiario

                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total

                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

End Class
