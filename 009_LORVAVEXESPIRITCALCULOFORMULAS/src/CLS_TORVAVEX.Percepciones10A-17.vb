' Computes payroll earning concepts 10A through 17 for one worker by writing Total, Exento and
' Gravado into entries of a concept collection keyed by code strings such as "10B" or "17". The
' public p_ methods read captured inputs Cap1 and Cap2, build the Total, split it into exempt and
' taxable parts, and add results into shared running entries PGR1, EX10, EX17 and EXEN with +=, so
' each method must run once per calculation or those sums count it twice. p_10C reads the Exento
' values of concepts 10, 17 and 18, so those must be computed before it. The private helpers
' return a Double array instead of touching the collection, splitting an amount against a limit of
' five times a daily value chosen between gPARAMS02.UMA_Diario and gPARAMS02.SalarioMinimoDf.
' Every method catches exceptions and shows them in a message box, leaving any values already
' written in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO


#Region "Conceptos TORVAVEX"
    ''FORMULAS INDIVIDUALES ****************************************************************
    'NOMBRE:SUB_FORMULA SUB_HORAS_EXTRAS_DOBLES_P_
    'CREADO:MARTES 17 DE ENERO DEL 2006
    ''*****************************************************************************
    ''*****************************************************************************
    'ARGUMENTOS
    'NUMDIAS= EL NUMERO DE DIAS A PROCESAR
    'RET= DEVUELVE EXENTO Y GRAVABLE, EXENTO, GRAVABLE, TOTAL POR INDICES 0,1,2,3 RESPECTIVAMENTE

    ''FORMULAS INDIVIDUALES ****************************************************************
    'NOMBRE:SUB_FORMULA SUB_HORAS_EXTRAS_DOBLES_()
    'CREADO:MARTES 17 DE ENERO DEL 2006
    ''*****************************************************************************
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, _
    ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        ' Five slots, indices 0 to 4: index 0 is the full amount, 1 the exempt part, 2 the taxable
        ' part, 3 the exempt amount used against the limit; index 4 is never written. When Horas
        ' is zero or negative every slot stays 0.
        Dim RET(4) As Double
        Dim mTRAB As CLS_TRABAJADORc
        Dim LimiteExento As Double
        Try
            mTRAB = mTRABAJADOR
            If Horas > 0 Then
                ' IIf evaluates both branches and returns Object, which is converted to Double
                ' here. Example: a daily value of 100 gives LimiteExento = 500.
                LimiteExento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                ' Hourly rate is an eighth of the daily wage, doubled, times the hours. Example:
                ' SueldoDiario 400, Horas 3 gives 400 / 8 = 50, times 2 = 100, times 3 = 300.
                RET(0) = mTRAB.SueldoDiario / 8 * 2 * Horas
                ' This test always uses SalarioMinimoDf, whatever ExentoUMA says; at or below it
                ' the whole amount is exempt and RET(2) stays 0.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    RET(1) = RET(0)
                    RET(3) = RET(0)
                Else
                    ' Half of the amount is exempt up to the limit. Example with limit 500: 300
                    ' gives 150 exempt and 150 taxable; 1200 gives half 600, so 500 exempt and 700
                    ' taxable.
                    If RET(0) / 2 <= LimiteExento Then
                        RET(1) = RET(0) / 2
                        RET(2) = RET(0) / 2
                        RET(3) = RET(0) / 2
                    Else
                        RET(1) = LimiteExento
                        RET(2) = RET(0) - LimiteExento
                        RET(3) = LimiteExento
                    End If
                End If
                'Aplicando limite de exentos
                If (AcumEx + RET(3)) > LimiteExento Then
                    RET(1) = LimiteExento - AcumEx
                    If RET(1) < 0 Then
                        RET(1) = 0
                    End If
                    RET(3) = LimiteExento
                Else
                    RET(3) = AcumEx + RET(3)
                End If
            End If
            ' On an exception the message box shows and the function ends without a Return, so the
            ' caller receives Nothing instead of an array.
            Return RET
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    'NOMBRE:SUB_FORMULA SUB_HORAS_EXTRAS_FIJAS_P_
    'CREADO:VIERNES 20 DE ENERO 2006
    ''*****************************************************************************
    ''*****************************************************************************
    'ARGUMENTOS
    'NUMDIAS= EL NUMERO DE DIAS A PROCESAR
    'RET= DEVUELVE EXENTO Y GRAVABLE, EXENTO, GRAVABLE, TOTAL POR INDICES 0,1,2,3 RESPECTIVAMENTE

    ''FORMULAS INDIVIDUALES ****************************************************************
    'NOMBRE:SUB_FORMULA SUB_HORAS_EXTRAS_FIJAS_()
    'CREADO:VIERNES 20 DE ENERO 2006
    ''*****************************************************************************
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, _
    ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim RET(4) As Double
        Dim mTRAB As CLS_TRABAJADORc
        Dim LimiteExento As Double
        Try
            mTRAB = mTRABAJADOR
            If Horas > 0 Then
                LimiteExento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                ' Same as the double-hours helper except the daily wage is divided by 7. Example:
                ' SueldoDiario 350, Horas 3 gives 50 × 2 × 3 = 300.
                RET(0) = mTRAB.SueldoDiario / 7 * 2 * Horas 'Horas Fijas 
                'verificar si el trabajdor es de salario minimo
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    RET(1) = RET(0)
                    RET(3) = RET(0)
                Else
                    'verificar si es un solo exento el de la divicion
                    If (RET(0) / 2) <= LimiteExento Then
                        RET(1) = RET(0) / 2
                        RET(2) = RET(0) / 2
                        RET(3) = RET(0) / 2
                    Else
                        RET(1) = LimiteExento
                        RET(2) = RET(0) - LimiteExento
                        RET(3) = LimiteExento
                    End If
                End If
                'Aplicando limite de exentos
                If AcumEx + RET(3) > LimiteExento Then
                    RET(1) = LimiteExento - AcumEx
                    RET(3) = LimiteExento - AcumEx
                    If RET(1) < 0 Then
                        RET(1) = 0
                        RET(3) = 0
                    End If
                Else
                    ' Below the limit RET(3) keeps this call's exempt amount only, unlike the
                    ' double-hours helper, which stores AcumEx + RET(3).
                    RET(1) = RET(3)
                    RET(3) = RET(3)
                End If
            End If
            Return RET
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
    'NOMBRE:SUB_FORMULA SUB_DESCANSO_
    'CREADO:MARTES 17 DE ENERO DEL 2006
    ''*****************************************************************************
    ''*****************************************************************************
    'ARGUMENTOS
    'NUMDIAS= EL NUMERO DE DIAS A PROCESAR
    'RET= DEVUELVE EXENTO Y GRAVABLE, EXENTO, GRAVABLE, TOTAL POR INDICES 0,1,2,3 RESPECTIVAMENTE

    ''FORMULAS INDIVIDUALES ****************************************************************
    'NOMBRE:SUB_FORMULA SUB_DESCANSO_()
    'CREADO:MARTES 17 DE ENERO DEL 2006
    ''*****************************************************************************
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim RET(4) As Double
        Dim mTRAB As CLS_TRABAJADORc
        Dim LimiteExento As Double
        Try
            mTRAB = mTRABAJADOR
            If Dias > 0 Then

                ' The limit scales with nExentos; when nExentos is 0 the limit is 0, so any
                ' positive amount is fully taxable. There is no minimum-wage test and AcumEx is
                ' not used.
                LimiteExento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                ' Two daily wages per day. Example: SueldoDiario 300, Dias 1 gives 600; with daily
                ' value 100 and nExentos 1 the limit is 500, so half, 300, is exempt and 300
                ' taxable.
                RET(0) = mTRAB.SueldoDiario * 2 * Dias
                'verificar si es un solo exento el de la divicion
                If (RET(0) / 2) <= LimiteExento Then
                    RET(1) = RET(0) / 2
                    RET(2) = RET(0) / 2
                    RET(3) = RET(0) / 2
                Else
                    RET(1) = LimiteExento
                    RET(2) = RET(0) - LimiteExento
                    RET(3) = LimiteExento
                End If
            End If
            Return RET
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function
    'NOMBRE:SUB_FORMULA SUB_FESTIVO_
    'CREADO:MIERCOLES 18 DE ENERO DEL 2006
    ''*****************************************************************************
    ''*****************************************************************************
    'ARGUMENTOS
    'NUMDIAS= EL NUMERO DE DIAS A PROCESAR
    'RET= DEVUELVE EXENTO Y GRAVABLE, EXENTO, GRAVABLE, TOTAL POR INDICES 0,1,2,3 RESPECTIVAMENTE

    ''FORMULAS INDIVIDUALES ****************************************************************
    'NOMBRE:SUB_FORMULA SUB_FESTIVO_()
    'CREADO:MIERCOLES 18 DE ENERO DEL 2006
    ''*****************************************************************************
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()

        Dim RET(4) As Double
        Dim mTRAB As CLS_TRABAJADORc
        Dim LimiteExento As Double
        Dim ValorEx As Double
        Try
            mTRAB = mTRABAJADOR
            If Dias > 0 Then
                ValorEx = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The nExentos argument is overwritten by Dias rounded up to a whole number: 1.5
                ' gives 1 + 1 = 2, while 2.0 stays 2. Truncation is done on a Decimal copy of
                ' Dias.
                nExentos = IIf((Dias - CDbl(Math.Truncate(CDec(Dias)))) > 0, Math.Truncate(CDec(Dias)) + 1, Math.Truncate(CDec(Dias)))
                ' Example: ValorEx 100 and 2 days gives a limit of 100 × 5 × 2 = 1000.
                LimiteExento = ValorEx * 5 * nExentos
                RET(0) = mTRAB.SueldoDiario * 2 * Dias
                'verificar si es un solo exento el de la divicion
                If (RET(0) / 2) <= LimiteExento Then
                    RET(1) = RET(0) / 2
                    RET(2) = RET(0) / 2
                    RET(3) = RET(0) / 2
                Else
                    RET(1) = LimiteExento
                    RET(2) = RET(0) - LimiteExento
                    RET(3) = LimiteExento
                End If

            End If
            Return RET
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
    'NOMBRE:p_10A_HorasDobles()
    'CREADO: 2008
    ''*****************************************************************************
    Public Function p_10A_HorasDobles( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Concept 10A takes the captured amount as its Total and treats all of it as taxable.
        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Exento and Gravado are reset on every call, but Total is only replaced when the
            ' concept is captured; otherwise it keeps whatever value it already held.
            mDictCON("10A").Exento = 0
            mDictCON("10A").Gravado = 0

            If mDictCON("10A").Capturado Then
                mDictCON("10A").Total = mDictCON("10A").Cap1
            End If


            ' Any nonzero Total, negative included, is added to PGR1. EX10 receives the exempt
            ' part, which is always 0 here.
            If mDictCON("10A").Total <> 0 Then

                mDictCON("PGR1").Total += mDictCON("10A").Total

                mDictCON("10A").Exento = 0
                mDictCON("10A").Gravado = mDictCON("10A").Total - mDictCON("10A").Exento

                mDictCON("EX10").Total += mDictCON("10A").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 10B splits a captured amount with the same half-exempt, five-day limit rule as the
    ''' double-hours helper, but it reads its inputs from the collection and writes its result back.
    ''' </summary>
    Public Function p_10B_HorasDoblesCapturadas( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            ' AplicaUma must be exactly "SI" to choose UMA_Diario; any other value chooses
            ' SalarioMinimoDf.
            Dim ValorExento As Double = IIf(mDictCON("10B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            Dim LimiteExento As Double
            LimiteExento = ValorExento * 5 * (1)

            mDictCON("10B").Exento = 0
            mDictCON("10B").Gravado = 0

            If mDictCON("10B").Capturado Then
                mDictCON("10B").Total = mDictCON("10B").Cap1

                ' The wage is compared with the chosen daily value, UMA or minimum wage, not
                ' always with the minimum wage as in the helpers. Example: value 100, Total 1200
                ' and a wage above 100 gives half 600 > 500, so Exento 500 and Gravado 700.
                If mTRAB.SueldoDiario <= ValorExento Then
                    mDictCON("10B").Exento = mDictCON("10B").Total
                    mDictCON("10B").Gravado = 0
                Else
                    If mDictCON("10B").Total / 2 <= LimiteExento Then
                        mDictCON("10B").Exento = mDictCON("10B").Total / 2
                        mDictCON("10B").Gravado = mDictCON("10B").Total / 2
                    Else
                        mDictCON("10B").Exento = LimiteExento
                        mDictCON("10B").Gravado = mDictCON("10B").Total - LimiteExento
                    End If
                End If
                ' Only captured amounts reach EX10; when not captured Exento and Gravado stay 0
                ' and Total is left unchanged.
                mDictCON("EX10").Total += mDictCON("10B").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDoblesCapturadas : " & ex.Message)
        End Try
    End Function
    'NOMBRE:p_10C_HORAS_EXTRAS_FIJAS_()
    'CREADO:43031.47180
    ''*****************************************************************************
    ''ANUAL
    Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 10C values Cap1 as fixed hours at double a seventh of the daily wage, then
        ' splits the amount into exempt and taxable, and removes the exemption when concepts 10,
        ' 17 and 18 already used the limit.
        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            ' All fields, Total included, are only touched when the concept is captured; otherwise
            ' earlier values remain.
            If mDictCON("10C").Capturado Then
                ' Example: SueldoDiario 350, Cap1 4 gives 4 × 50 × 2 = 400.
                mDictCON("10C").Total = mDictCON("10C").Cap1 * (mTRAB.SueldoDiario / 7) * 2
                mDictCON("10C").Exento = 0
                mDictCON("10C").Gravado = 0
                Dim LimiteExento As Double
                Dim ValorExento As Double = IIf(mDictCON("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                LimiteExento = ValorExento * 5

                If mDictCON("10C").Total <> 0 Then
                    'SI EL TRABAJADOR ES DE SALARIO MINIMO

                    If mTRAB.SueldoDiario <= ValorExento Then

                        mDictCON("10C").Exento = mDictCON("10C").Total
                        mDictCON("10C").Gravado = 0
                    Else

                        'verificar si es un solo exento el de la divicion
                        If mDictCON("10C").Total / 2 <= LimiteExento Then

                            mDictCON("10C").Exento = mDictCON("10C").Total / 2
                            mDictCON("10C").Gravado = mDictCON("10C").Total / 2
                        Else
                            mDictCON("10C").Exento = LimiteExento
                            mDictCON("10C").Gravado = mDictCON("10C").Total - LimiteExento
                        End If

                        '- Solo si existe Tiempo doble con motivo de carga =  1 exento
                        '- Solo si existe Tiempo doble doble con motivo de carga = 1 exento
                        '- Solo si existe Tiempo triple con motivo de carga = 2 exento
                        '- Solo si existe Días de descanso laborado con motivo de carga = 7 días de exento
                        '- Solo si existe Días festivos laborados con motivo de carga = 7 días de exento
                        If mDictCON("10").Exento + mDictCON("17").Exento + mDictCON("18").Exento > LimiteExento Then
                            mDictCON("10C").Exento = 0
                            mDictCON("10C").Gravado = mDictCON("10C").Total
                        End If

                    End If
                    mDictCON("EX10").Total += mDictCON("10C").Exento
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 11A copies the captured amount into Total and Gravado. Exento is not assigned here,
    ''' and no running entry such as PGR1 or EX10 is updated.
    ''' </summary>
    Public Function p_11A_HorasTriplesCapturadas( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim LimiteExento As Double
            LimiteExento = IIf(mDictCON("11A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mDictCON("11A").Capturado Then
                mDictCON("11A").Total = mDictCON("11A").Cap1
                mDictCON("11A").Gravado = mDictCON("11A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_11A_HorasTriplesCapturadas : " & ex.Message)
        End Try

    End Function


    'NOMBRE:p_12_ANTICIPO_SUELDO_()
    'CREADO:VIERNES 20  ENERO 2006
    ''*****************************************************************************
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Concept 12 builds its Total from days in Cap1 and an amount in Cap2, all taxable.
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ': Captura 1 = Días  Captura 2 = Cantidad
            If mDictCON("12").Cap1 <> 0 Then
                'Capturado en dias 
                mDictCON("12").Total = mDictCON("12").Cap1 * mTRAB.SueldoDiario
            End If
            ' Cap2 is added whether or not Cap1 was used. Example: Cap1 2, wage 300, Cap2 100
            ' gives 700. When Cap1 is 0 the Total is not reset, so Cap2 is added to whatever Total
            ' already held.
            mDictCON("12").Total += mDictCON("12").Cap2
            mDictCON("PGR1").Total += mDictCON("12").Total
            mDictCON("12").Exento = 0
            mDictCON("12").Gravado = mDictCON("12").Total - mDictCON("12").Exento
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    '12A Bonos de eficiencia para productividad 06
    Public Function P_12A_BONOS_EJECT_2006(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Concept 12A takes the captured amount as Total, fully taxable, and adds it to PGR1 even
        ' when it is zero.
        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'Total
            If mDictCON("12A").Capturado Then
                mDictCON("12A").Total = mDictCON("12A").Cap1
            End If
            mDictCON("PGR1").Total += mDictCON("12A").Total
            mDictCON("12A").Exento = 0
            mDictCON("12A").Gravado = mDictCON("12A").Total - mDictCON("12A").Exento
        Catch ex As Exception
            MessageBox.Show("P_12A_BONOS_EJECT_2006 : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Concept 13 uses captured days or amount, or else a fixed 500 when service length and the
    ''' period meet the conditions below. It is fully taxable.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim PorcentajeAguinaldo As Double
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERI As CLS_PERIODO = mPERIODO


            If mDictCON("13").Capturado Then
                ' Days in Cap1 take precedence; Cap2 is only read when Cap1 is 0.
                If mDictCON("13").Cap1 <> 0 Then
                    mDictCON("13").Total = mDictCON("13").Cap1 * mTRAB.SueldoDiario
                ElseIf mDictCON("13").Cap2 <> 0 Then
                    mDictCON("13").Total = mDictCON("13").Cap2
                End If
            Else
                ' Days are counted inclusively from FechaIngreso to FechaFinal, then divided by
                ' 365, so the variable holds years of service. Example: a difference of 1826 days
                ' gives 1827 / 365 ≈ 5.005.
                PorcentajeAguinaldo = DateDiff(DateInterval.Day, mTRAB.FechaIngreso, mPERI.FechaFinal) + 1
                PorcentajeAguinaldo /= 365


                ' The period Categoria must start with "Q", IsMesFin must be true and service must
                ' be at least 5 years. VB And evaluates all three tests. When any test fails Total
                ' keeps its previous value.
                If Mid(mPERI.Categoria, 1, 1) = "Q" And mPERI.IsMesFin And PorcentajeAguinaldo >= 5 Then
                    mDictCON("13").Total = 500
                End If
            End If
            mDictCON("PGR1").Total += mDictCON("13").Total
            mDictCON("13").Exento = 0
            mDictCON("13").Gravado = mDictCON("13").Total - mDictCON("13").Exento
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 14 takes Cap1 as the taxable amount and Cap2 as the exempt amount. Example: Cap1
    ''' 1000, Cap2 200 gives Total 1200, PGR1 += 1000 and EXEN += 200.
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim RetroGravado As Double
            Dim RetroExento As Double
            If mDictCON("14").Cap1 <> 0 Then
                RetroGravado = mDictCON("14").Cap1
            End If
            If mDictCON("14").Cap2 <> 0 Then
                RetroExento = mDictCON("14").Cap2
            End If
            mDictCON("14").Total = RetroGravado + RetroExento

            mDictCON("PGR1").Total += RetroGravado
            mDictCON("EXEN").Total += RetroExento

            mDictCON("14").Exento = RetroExento
            mDictCON("14").Gravado = RetroGravado
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 15 values Cap1 at two daily wages each and adds the amount in Cap2, all taxable.
    ''' Example: Cap1 2, wage 300, Cap2 50 gives 1250. Both branches give the same product because a
    ''' Cap1 of 0 yields 0.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mDictCON("15").Capturado Then
                If mDictCON("15").Cap1 <> 0 Then
                    mDictCON("15").Total = mDictCON("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    mDictCON("15").Total = 0
                End If
            Else
                mDictCON("15").Total = mDictCON("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
            End If
            mDictCON("15").Total += mDictCON("15").Cap2
            mDictCON("15").Exento = 0
            mDictCON("15").Gravado = mDictCON("15").Total - mDictCON("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 15A takes the captured amount as Total, fully taxable, and adds it to PGR1.
    ''' </summary>
    Public Function P_15A_TRANSPORTE(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mDictCON("15A").Capturado Then
                mDictCON("15A").Total = mDictCON("15A").Cap1
            End If
            mDictCON("PGR1").Total += mDictCON("15A").Total
            mDictCON("15A").Exento = 0
            mDictCON("15A").Gravado = mDictCON("15A").Total - mDictCON("15A").Exento
        Catch ex As Exception
            MessageBox.Show("P_15A_TRANSPORTE : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When both captures are set, Cap2 wins because it is assigned last. Example: Cap1 2 at wage
    ''' 300 first gives 600, then Cap2 150 replaces it with 150. When the concept is not captured
    ''' Total is left as it was.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mDictCON("16").Capturado Then
                If mDictCON("16").Cap1 <> 0 Then
                    mDictCON("16").Total = mDictCON("16").Cap1 * mTRAB.SueldoDiario
                End If
                If mDictCON("16").Cap2 <> 0 Then
                    mDictCON("16").Total = mDictCON("16").Cap2
                End If
            End If
            mDictCON("PGR1").Total += mDictCON("16").Total
            mDictCON("16").Exento = 0
            mDictCON("16").Gravado = mDictCON("16").Total - mDictCON("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16A copies Cap1 into Total on every call, captured or not, and counts it as fully
    ''' taxable.
    ''' </summary>
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mDictCON("16A").Total = mDictCON("16A").Cap1
            mDictCON("PGR1").Total += mDictCON("16A").Total
            mDictCON("16A").Exento = 0
            mDictCON("16A").Gravado = mDictCON("16A").Total - mDictCON("16A").Exento
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 16B copies Cap1 into Total on every call, captured or not, and counts it as fully
    ''' taxable.
    ''' </summary>
    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mDictCON("16B").Total = mDictCON("16B").Cap1
            mDictCON("PGR1").Total += mDictCON("16B").Total
            mDictCON("16B").Exento = 0
            mDictCON("16B").Gravado = mDictCON("16B").Total - mDictCON("16B").Exento
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 16C takes the captured amount as Total, fully taxable, and adds it to PGR1.
    ''' </summary>
    Public Function P_16C_CAMAS_EXTRAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
   ByVal mPERIODO As CLS_PERIODO, _
   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mDictCON("16C").Capturado Then
                mDictCON("16C").Total = mDictCON("16C").Cap1
            End If
            mDictCON("PGR1").Total += mDictCON("16C").Total
            mDictCON("16C").Exento = 0
            mDictCON("16C").Gravado = mDictCON("16C").Total - mDictCON("16C").Exento
        Catch ex As Exception
            MessageBox.Show("P_16C_CAMAS_EXTRAS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 16D takes the captured amount as Total, fully taxable, and adds it to PGR1.
    ''' </summary>
    Public Function P_16D_TURNO_SENCILLO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mDictCON("16D").Capturado Then
                mDictCON("16D").Total = mDictCON("16D").Cap1
            End If
            mDictCON("PGR1").Total += mDictCON("16D").Total
            mDictCON("16D").Exento = 0
            mDictCON("16D").Gravado = mDictCON("16D").Total - mDictCON("16D").Exento
        Catch ex As Exception
            MessageBox.Show("P_16D_TURNO_SENCILLO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 17 values days in Cap1 at double the daily wage, adds the amount in Cap2, and
    ''' exempts half of the Total up to a limit that depends on the number of days.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mDictCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim LimiteExento As Double

            ' LimiteExento holds only the daily value here; the multiplier of 5 or 10 is applied
            ' below.
            LimiteExento = IIf(mDictCON("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Cap2 is part of the Total, so half of it also counts toward the exempt amount.
            mDictCON("17").Total = (mDictCON("17").Cap1 * mTRAB.SueldoDiario * 2) + mDictCON("17").Cap2
            mDictCON("PGR1").Total += mDictCON("17").Total

            mDictCON("17").Exento = 0
            'verificar si es un solo exento el de la divicion
            If mDictCON("17").Cap1 < 2 Then
                If mDictCON("17").Total / 2 > LimiteExento * 5 Then
                    mDictCON("17").Exento = LimiteExento * 5
                Else
                    mDictCON("17").Exento = mDictCON("17").Total / 2
                End If
            Else
                If mDictCON("17").Total / 2 > LimiteExento * 10 Then
                    mDictCON("17").Exento = LimiteExento * 10
                Else
                    mDictCON("17").Exento = mDictCON("17").Total / 2
                End If

            End If
            ' EX17 accumulates this exempt amount; p_10C later reads Exento of concept 17
            ' directly.
            mDictCON("EX17").Total += mDictCON("17").Exento

            mDictCON("17").Gravado = mDictCON("17").Total - mDictCON("17").Exento

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
