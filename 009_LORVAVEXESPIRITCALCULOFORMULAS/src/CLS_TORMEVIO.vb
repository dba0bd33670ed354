Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms


''' <summary>
''' Clase para las formulas aplicadas a las empresas del grupo
''' 15-octubre-2010
''' </summary>
Partial Public Class CLS_TORMEVIO
    Implements I_FORMULARIO
    Private OPERACION As String  'Controla el tipo de movimiento : NUEVO o VIGENCIA

#Region "PERCEPCIONES"

    '********************************************************************************************************
    'PERCEPCIONES 
#Region "P01 - SUELDO DIARIO"
    ''' <summary>
    ''' ENCABEZADO :SUELDOS CAPTURADO , SUELDOS VIGENCIA , SUELDO SINCAPTURAR 
    ''' ENCABEZADO : SUELDOS DIARIO , SUELDO VIGENCIA , SUELDO SINCAPTURAR 
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        ' Results go out only through mCONCEPTOS. The function has no Return, so it always
        ' gives Nothing. This is the only formula here that takes modo.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' Precedence is captured Cap1 days, then captured Cap2 as a ready
                        ' amount, then zero. An uncaptured 01 falls to DVIG, and only after
                        ' that to the kardex. A captured 01 with Cap1 and Cap2 both zero pays
                        ' nothing, even when DVIG holds days.
                        If mCONCEPTOS.Item("01").Capturado Then
                            'SI  HAY SUELDO PROPORCIONAL CAPTURADO :
                            If mCONCEPTOS.Item("01").Cap1 <> 0 Then
                                ' DNOM is assigned, not added to, and only on this path; every
                                ' other path leaves DNOM as it was. Because p_02_SeptimoDia
                                ' adds its days to DNOM, it must run after this.
                                mCONCEPTOS.Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1
                                'El Sueldo Diario 
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1

                                'SI SE TIENE UN SUELDO CAPTURADO 
                            ElseIf mCONCEPTOS.Item("01").Cap2 <> 0 Then
                                '2. Si hay SUELDO PROPORCIONAL VIGENCIA 
                                mCONCEPTOS.Item("01").Total = mCONCEPTOS.Item("01").Cap2
                            Else
                                'SI NO HAY SUELDO PROPORCIONAL CAPTURADO 
                                mCONCEPTOS.Item("01").Total = 0
                            End If   'If .Item("01").Cap1 <> 0 Then

                        ElseIf mCONCEPTOS.Item("DVIG").Capturado Then
                            ' DVIG.Total is read as a day count and copied into Cap1, so after
                            ' the call Cap1 shows the days paid. For example, 15 days at
                            ' SueldoDiario 400 give 6000.
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            'El Sueldo Diario 
                            mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1


                        Else

                            'SI NO HAY SUELDO PROPORCIONAL CAPTURADO 
                            mCONCEPTOS.Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total

                            '1. Vigencias SueldoDiario de: kardex
                            mTRABAJADOR.LoadKardexBasico()
                            'valida el movimiento de suelos 
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim()) = True And modo = "N" Then
                                'SI HAY MOVIMIENTO DE SUELDOS 
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())

                                ' Total is taken from vig_sueldo_diario as it comes back, with
                                ' no multiplication by Cap1 days. The test above uses And, not
                                ' AndAlso, so GetValidaSueldosVigenciaMovimiento runs even
                                ' when modo is not "N". Only modo "N" together with a valid
                                ' salary movement reaches this line; every other case pays
                                ' SueldoDiario times Cap1.
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                'El Sueldo Diario 
                                mCONCEPTOS.Item("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("01").Cap1
                            End If
                        End If

                        'GRAVABLE E EXENTO 
                        mCONCEPTOS.Item("01").Exento = 0
                        ' Exento is always 0, so the whole salary is taxable and Gravado
                        ' equals Total. For example, 7 days at 300 give a Total and Gravado of
                        ' 2100, and PGR1 rises by 2100.
                        mCONCEPTOS.Item("01").Gravado = mCONCEPTOS.Item("01").Total - mCONCEPTOS.Item("01").Exento

                        'SUELDO + COMISIONES
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01").Total

                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown. Anything written to
            ' mCONCEPTOS before the failure stays, so Cap1, Total or DNOM can be left half
            ' updated.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P01A - HONORARIOS"
    ''' <summary>
    ''' HONORARIOS
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' A captured Cap1 is the whole fee amount. An uncaptured one pays the full
        ' SueldoMensual with no proration by days.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("01A").Capturado Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1

                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If

                    'SUELDO + COMISIONES
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    ' PGR1 is fed before Exento and Gravado are set. The order does not
                    ' matter, since PGR1 reads only Total.
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' HONORARIOS ASIMULABLES
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS
                ' There is no Else. When 01B is not captured, Total keeps its prior value, and
                ' that value is what goes into PGR1 and Gravado.
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If


                'SUELDO + COMISIONES
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function


#End Region

#Region "D02 - SEPTIMO DIA"
    ''' <summary>
    ''' Sueldos Caido : 02 
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' When captured, Cap1 is days, while Cap2 and Cap3 are amounts taken as entered.
            ' When not captured, the days come from SEPD.
            With mCONCEPTOS("02")
                If .Capturado Then

                    '1.SI ES SUELDO CAIDO CAPTURADO :
                    If .Cap1 <> 0 Then
                        ' On this path Cap1 is days, so 2 days at SueldoDiario 300 give 600.
                        ' The same days are added to DNOM, while p_01_Sueldo assigns DNOM with
                        ' "=". This formula therefore has to run after p_01_Sueldo, or the
                        ' added days are overwritten.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        'Actualizar los dias normales :
                        'Modificacion 13-Modificacion-2009
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        '2. Si hay SUELDO CAIDO VIGENCIA 
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3. SUELDO CAIDO PARCIAL A CAPTURAR 
                        .Total = .Cap3
                    Else
                        'NO HAY NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    

                    'oct-25-2010
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Only a PagoVigencia of exactly "NO" takes the days from SEPD.Cap1;
                        ' any other value takes SEPD.Total. Either way Cap1 is overwritten
                        ' with the days used.
                        .Cap1 = mCONCEPTOS("SEPD").Cap1  'Dias Septimos

                    Else   'SI se debe pagar  
                        .Cap1 = mCONCEPTOS("SEPD").Total  'Dias Septimos
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario


                End If  'If .Capturado Then

                'GRAVABLE E EXENTO 
                mCONCEPTOS("02").Exento = 0
                ' Unlike salary, fees, commissions and extra rooms, this amount is not added
                ' to PGR1.
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#End Region


#Region "02A - FALTAS INJUSTIFICADAS"
    ''' <summary>
    ''' LEYENDA    
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The concepts 02A to 02J share one pattern. A captured Cap1 is days and is charged at
        ' SueldoDiario with a minus sign, and that count is written into a day counter
        ' concept. An uncaptured concept reads its days back from that counter and stores them
        ' in Cap1.
        Try
            With mCONCEPTOS("02A")
                If .Capturado Then

                    '1. SI ES ASISTENCIA CAPTURADA :
                    If .Cap1 <> 0 Then

                        'DIAS FALTAS A PAGO 
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' For example, 2 days at SueldoDiario 250 give -500. DIASF is
                        ' overwritten with the captured days, not added to.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Cap2 and Cap3 are not negated, only Cap1 days are. A deduction entered
                    ' as an amount has to carry its own minus sign, or it raises the pay
                    ' instead.
                    ElseIf .Cap2 <> 0 Then
                        '2. SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3. SI TIENE PAGO VIGENCIA
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DIASF").Total

                    'DIAS FALTAS A PAGO 
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                End If  'If .Capturado Then


                ' With Exento at 0, Gravado carries the same negative sign as Total. None of
                ' these deductions touch PGR1.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
#End Region

#Region "02B - INCAPACIDADES EG"
    ''' <summary>
    ''' INCAPACIDADES 
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same pattern as 02A, with DINCAP as the day counter.
            With mCONCEPTOS("02B")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then

                        'DIAS INCAPACIDAD A PAGO 
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        '2.- SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3.- SI TIENE PAGO  PARCIAL A CAPTURAR 
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DINCAP").Total

                    'IMSS - DIAS INCAPACIDAD  X ENFERMEDAD
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
#End Region

#Region "02C - INCAP MATERNIDAD"
    ''' <summary>
    ''' incapacidad maternidad : sueldo 
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same pattern as 02A, with DIASM as the day counter.
            With mCONCEPTOS("02C")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then

                        'DIAS INCAPACIDAD A PAGO 
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        '2.- SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3.- SI TIENE PAGO  PARCIAL A CAPTURAR 
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DIASM").Total

                    'DIAS INCAPACIDAD A PAGO 
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "02D - INCAPACIDAD RT"
    ''' <summary>
    '''  incapacidad rt : sueldo 
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same pattern as 02A, with DIAST as the day counter.
            With mCONCEPTOS("02D")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then

                        'DIAS INCAPACIDAD A PAGO 
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        '2.- SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3.- SI TIENE PAGO  PARCIAL A CAPTURAR 
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DIAST").Total

                    'DIAS INCAPACIDAD A PAGO 
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
#End Region

#Region "02E - PERMISO SOLIDARIO"
    ''' <summary>
    '''  Permiso Solidario : sueldo 
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same pattern as 02A, with DIASO as the day counter.
            With mCONCEPTOS("02E")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then

                        'DIAS INCAPACIDAD A PAGO 
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        '2.- SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3.- SI TIENE PAGO  PARCIAL A CAPTURAR 
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DIASO").Total

                    'DIAS INCAPACIDAD A PAGO 
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
#End Region

#Region "02F - PERMISO CON SUELDO"
    ''' <summary>
    '''  Permiso Con Sueldo (no se paga falta) : sueldo 
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same pattern as 02A, with DIASP as the day counter.
            With mCONCEPTOS("02F")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then

                        'DIAS INCAPACIDAD A PAGO 
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        '2.- SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3.- SI TIENE PAGO  PARCIAL A CAPTURAR 
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DIASP").Total

                    'DIAS INCAPACIDAD A PAGO 
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "02G - RETARDOS"
    ''' <summary>
    '''  Retardos no pagar  : sueldo 
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same pattern as 02A, with DIASR as the day counter.
            With mCONCEPTOS("02G")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then

                        'DIAS INCAPACIDAD A PAGO 
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        '2.- SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3.- SI TIENE PAGO  PARCIAL A CAPTURAR 
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DIASR").Total

                    'DIAS INCAPACIDAD A PAGO 
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
#End Region

#Region "02H - SUSPENSIONES"
    ''' <summary>
    '''  Dias suspendidos  : sueldo 
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same pattern as 02A, with DIASS as the day counter.
            With mCONCEPTOS("02H")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then

                        'DIAS INCAPACIDAD A PAGO 
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        '2.- SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3.- SI TIENE PAGO  PARCIAL A CAPTURAR 
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DIASS").Total

                    'DIAS INCAPACIDAD A PAGO 
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
#End Region


#Region "02I - PERMISO C SUELDO"
    ''' <summary>
    '''  PERMISO C SUELDO  : sueldo 
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Captured Cap1 days are written into DIASC, and the uncaptured path reads its
            ' days back from DIASC.
            With mCONCEPTOS("02I")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then

                        'DIAS INCAPACIDAD A PAGO 
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Cap2 <> 0 Then
                        '2.- SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3.- SI TIENE PAGO  PARCIAL A CAPTURAR 
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DIASC").Total

                    'DIAS INCAPACIDAD A PAGO 
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
#End Region

#Region "02P - PERMISO PATERNIDAD"
    ''' <summary>
    '''  PERMISO PATERNIDAD
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Here a captured Cap1 is an amount, not days, and Cap2 and Cap3 are never read.
            ' The uncaptured path pays DPXP days at SueldoDiario as a positive amount, so 5
            ' days at 300 give 1500.
            With mCONCEPTOS("02P")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then
                        .Total = .Cap1

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DPXP").Total

                    'DIAS INCAPACIDAD A PAGO 
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region
#Region "02J - DESCANSOXVACACIONES"
    ''' <summary>
    '''  Descanso x vacaciones  : se descuento 
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Same pattern as 02A, with DIASX as the day counter.
            With mCONCEPTOS("02J")
                If .Capturado Then

                    '1.SI es SUELDO INCAPACIDAD  proporcional
                    If .Cap1 <> 0 Then

                        'DIAS INCAPACIDAD A PAGO 
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ElseIf .Cap2 <> 0 Then
                        '2.- SI TIENE PAGO VIGENCIA
                        .Total = .Cap2

                    ElseIf .Cap3 <> 0 Then
                        '3.- SI TIENE PAGO  PARCIAL A CAPTURAR 
                        .Total = .Cap3

                    Else
                        'NO TIENE NADA 
                        .Total = 0
                    End If  'If .Cap1 <> 0 Then	

                Else  'SI NO ESTA CAPTURADO 
                    'AUTOCALCULO :    
                    .Cap1 = mCONCEPTOS("DIASX").Total

                    'DIAS INCAPACIDAD A PAGO 
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1

                End If  'If .Capturado Then


                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
#End Region

#Region "P03 - COMISIONES"
    ''' <summary>
    ''' Comisiones tiene : 3.1 y 3.2 
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' Capturado is never checked here, so the first nonzero of Cap1, Cap2 and Cap3
            ' wins. With all three at zero, Total keeps whatever value it already had, and
            ' that value is still added to PGR1.
            With mCONCEPTOS
                'COMISION
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 <> 0 Then
                    'SI SE TIENE UN SUELDO CAPTURADO 
                    .Item("03").Total = .Item("03").Cap2

                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3

                End If

                'SUELDO + COMISIONES
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "04 - CUARTOS EXTRAS"
    ''' <summary>
    ''' CUARTOS EXTRAS
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim dt As New DataTable
        Try
            Dim CON As CLS_COLLECTION_CONCEPTOS
            Dim TRA As CLS_TRABAJADORc
            Dim PER As CLS_PERIODO
            Dim fila As DataRow
            Dim total As Double = 0
            Dim cantidad As Integer = 0

            CON = mCONCEPTOS
            TRA = mTRABAJADOR
            PER = mPERIODO
            ' Total is reset first so that an uncaptured concept with no result from
            ' CalculoCuartosExtras ends at 0 rather than at an earlier amount.
            CON("04").Total = 0

            If CON("04").Capturado Then
                'CAPTURADO 
                CON("04").Total = CON("04").Cap1 * gPARAMS02.CuartosExtras   ' En caso de un dia
                CON("04").Total += CON("04").Cap2  'VIGENCIA
            Else
                'NO CAPTURADO CALCUL CON TIEMPO EXTRA

                'WEEK SE DEBE CALCULAR LOS DIAS * CUARTOS EXTRAS
                dt = CLS_CALCULO.CalculoCuartosExtras(TRA.ClaveCompania.Trim, TRA.Clave.Trim, PER.FechaInicial, PER.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                ' Only the first row is read. When the table has no rows, Cap1 and Total both
                ' become 0. When the result is Nothing, Cap1 keeps its old value and Total
                ' stays at the 0 set above.
                If dt IsNot Nothing Then
                    If dt.Rows.Count > 0 Then
                        fila = dt.Rows(0)
                        total = CDbl(IIf(Not IsDBNull(fila("COSTO_TOTAL")), fila("COSTO_TOTAL"), 0))
                        ' A DBNull count or cost is taken as 0. CInt rounds a fractional count
                        ' to the nearest even integer on a tie, so 2.5 becomes 2 and 3.5
                        ' becomes 4.
                        cantidad = CInt(IIf(Not IsDBNull(fila("TOTAL_CUARTOS")), fila("TOTAL_CUARTOS"), 0))
                    End If
                    CON("04").Cap1 = cantidad
                    CON("04").Total = total


                End If
            End If '  If CON("04").Capturado Then


            ' PGR1 is only ever added to in these formulas, never reset. Running this twice
            ' for one period counts the rooms twice.
            CON("PGR1").Total += CON("04").Total
            CON("04").Exento = 0
            CON("04").Gravado = CON("04").Total - CON("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
