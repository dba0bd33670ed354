Imports System.Math
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO

    Public Function p_40_PremioPuntualidad( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
     )

        Try
            Dim UMAaplicado As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mCONCEPTOS("40")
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
                    Dim importe As Double = UMAaplicado * 0.2 * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total)
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = importe / 2
                    Else
                        .Total = importe / 2
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try


    End Function
    Public Function p_41_PremioAsistencia( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )

        Try

            Dim UMAaplicado As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS("41")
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
                    Dim importe As Double = UMAaplicado * 0.2 * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total)
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = importe / 2
                    Else
                        .Total = importe / 2
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try


    End Function

    Public Function p_42_FondoAhorro( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )


        Try


            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            Dim importe As Double
                            Dim UMAaplicado As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim UMAexento As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim ImporteTope As Double = UMAaplicado * 30 * 10 * 0.13
                            ImporteTope = ImporteTope / 2
                            Dim diasMes As Double
                            Dim diasPeriodo As Integer
                            Dim tasaFondoAhorro As Double
                            Dim ImporteTopeExento As Double = UMAexento * 30 * 10 * 0.13
                            ImporteTopeExento = ImporteTopeExento - (.Item("EX42").AcumuladoMensual)
                            ImporteTopeExento = IIf(ImporteTopeExento <= 0, 0, ImporteTopeExento)

                            diasMes = mPERIODO.Dias

                            If mCONCEPTOS.Item("42").Capturado Then
                                importe = mCONCEPTOS.Item("42").Cap1
                                If importe > ImporteTopeExento Then
                                    mCONCEPTOS.Item("42").Exento = ImporteTopeExento
                                Else
                                    mCONCEPTOS.Item("42").Exento = importe
                                End If

                            Else

                                diasPeriodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total

                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    tasaFondoAhorro = gPARAMS02.FondoAhorroSp
                                Else
                                    tasaFondoAhorro = gPARAMS02.FondoAhorroCp
                                End If


                                importe = mTRABAJADOR.SueldoDiario * diasPeriodo * tasaFondoAhorro

                                If importe > ImporteTope Then
                                    importe = ImporteTope
                                End If

                                If importe > ImporteTopeExento Then
                                    mCONCEPTOS.Item("42").Exento = ImporteTopeExento
                                Else
                                    mCONCEPTOS.Item("42").Exento = importe
                                End If

                            End If

                            mCONCEPTOS.Item("42").Total = importe
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                            mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_42A_InteresesFondoAhorro( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )


        Try

            With mCONCEPTOS("42A")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )


        Try

            With mCONCEPTOS("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                Else
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If

                .Exento = .Total
                .Gravado = .Total - .Exento

                mCONCEPTOS("EX44").Total += .Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    Public Function p_44A_DevolucionFondoAhorroEmpresa( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )


        Try

            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                Else
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If

                .Exento = .Total
                .Gravado = .Total - .Exento

                mCONCEPTOS("EX44").Total += .Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    Public Function p_43_LiquidacionFondoAhorroTrabajador( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
     )


        Try
            With mCONCEPTOS("43")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    Public Function p_43A_LiquidacionFondoAhorroEmpresa( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
     )


        Try
            With mCONCEPTOS("43A")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_45_ValesDespensa( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
    )
        Try

            With mPERIODO
                If Not .IsMesInicio Then
                    With mTRABAJADOR
                        With mCONCEPTOS
                            With mANUALES

                                Dim importeBruto As Double
                                Dim importeEx As Double
                                Dim ImporteTopeExento As Double
                                Dim tasaCalculo As Double

                                Dim diasPeriodo As Integer
                                Dim diasFaltasPeriodoAc As Integer
                                Dim diasMes As Integer
                                Dim otrosIngresosVariables As Double

                                diasPeriodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total
                                diasFaltasPeriodoAc = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                                diasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                                otrosIngresosVariables = _
                                    mANUALES.Item("01").AcumuladoMensual _
                                    + mANUALES.Item("05").AcumuladoMensual _
                                    + mANUALES.Item("20").AcumuladoMensual

                                If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                                    diasFaltasPeriodoAc = 0
                                    otrosIngresosVariables = 0
                                End If

                                Dim UMAaplicado As Double = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim UMAexento As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim ImporteLimite As Double = UMAaplicado * 30

                                ImporteLimite = Redondea(ImporteLimite)

                                ImporteTopeExento = (UMAexento * 30)
                                ImporteTopeExento = ImporteTopeExento - (.Item("EX49").AcumuladoMensual)
                                ImporteTopeExento = IIf(ImporteTopeExento <= 0, 0, ImporteTopeExento)
                                ImporteTopeExento = Redondea(ImporteTopeExento)

                                importeBruto = 0
                                If mPERIODO.IsMesFin Or mCONCEPTOS("45").Capturado Then
                                    If mCONCEPTOS("45").Capturado Then
                                        importeBruto = mCONCEPTOS("45").cap1

                                        If importeBruto > ImporteTopeExento Then
                                            importeEx = ImporteTopeExento
                                        Else
                                            importeEx = importeBruto
                                        End If

                                    Else
                                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And mPERIODO.IsMesFin Then
                                            tasaCalculo = gPARAMS02.ValesDespensaSp
                                            importeBruto = UMAaplicado * tasaCalculo / 30 * (diasPeriodo + diasFaltasPeriodoAc)
                                        ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And mPERIODO.IsMesFin Then
                                            tasaCalculo = gPARAMS02.ValesDespensaCp
                                            importeBruto = (mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total + otrosIngresosVariables) * tasaCalculo
                                        End If

                                        importeBruto = Redondea(importeBruto)

                                        If importeBruto > ImporteLimite Then
                                            importeBruto = ImporteLimite
                                        End If

                                        If importeBruto > ImporteTopeExento Then
                                            importeEx = ImporteTopeExento
                                        Else
                                            importeEx = importeBruto
                                        End If

                                    End If
                                Else
                                    tasaCalculo = gPARAMS02.ValesDespensaCp
                                    If tasaCalculo > 0 Then
                                        importeBruto = (mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total + otrosIngresosVariables) * tasaCalculo

                                        importeBruto = Redondea(importeBruto)

                                        If importeBruto > ImporteLimite Then
                                            importeBruto = ImporteLimite
                                        End If

                                        If importeBruto > ImporteTopeExento Then
                                            importeEx = ImporteTopeExento
                                        Else
                                            importeEx = importeBruto
                                        End If
                                    End If
                                End If


                                If mCONCEPTOS.Item("DVIG").Total > 0 Then
                                    mCONCEPTOS.Item("45").Total = importeBruto
                                    mCONCEPTOS.Item("EX49").Total = importeEx
                                    mCONCEPTOS.Item("45").Exento = importeEx
                                    mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento)
                                End If

                            End With
                        End With
                    End With
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    Public Function p_45A_COMPLEMENTO_VALES( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
     )

        Try
            With mCONCEPTOS
                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1
                End If

                .Item("PGR1").Total += .Item("45A").Total

                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                .Item("EX49").Total += .Item("45A").Total
                .Item("EXEN").Total += .Item("45A").Total


                .Item("49").Total = .Item("45").Total + .Item("45A").Total
                .Item("49").Exento += .Item("45A").Total
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_COMPLEMENTO_VALES : " & ex.Message)
        End Try

    End Function

    Public Function p_46_SUBSIDIO_POR_INCAP_( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                    ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                    ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                        mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                    End If

                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("46").Total

                    mCONCEPTOS.Item("46").Exento = 0
                    mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total - mCONCEPTOS.Item("46").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function
    Public Function p_890Z_AJUSTE_( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try


    End Function
    Public Function d_590Z_AJUSTE_( _
     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try


    End Function

    Public Function d_51x_REGLAMENTO_86_PTU_( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim calculoSubsidio As New CLS_IMPUESTOS
        Dim calculoSinSubsidio As New CLS_IMPUESTOS
        Dim importePremisoGravadoISR As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS

                Dim diasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim ingresoTotalGravado As Double = mTRABAJADOR.SueldoDiario * diasMes
                Dim calculoReglamento113 As Double = ingresoTotalGravado
                Dim importeReglamento86 As Double

                calculoSinSubsidio.CalculoReglamento113SinSubsEmp_(calculoReglamento113)

                If .Item("31").Reglamento = 86 Then

                    Dim ptuGravada, PTUDiaria, totalEnMes, ptuDiariaAdicional, calculoISRDiario, valorCalculo As Double

                    ptuGravada = .Item("31").Total - .Item("EX31").Total
                    PTUDiaria = ptuGravada / 365
                    totalEnMes = PTUDiaria * 30.4
                    ptuDiariaAdicional = ingresoTotalGravado + totalEnMes
                    importePremisoGravadoISR.CalculoReglamento113SinSubsEmp_(ptuDiariaAdicional)
                    calculoISRDiario = importePremisoGravadoISR.ISPT - calculoSinSubsidio.ISPT
                    If totalEnMes <> 0 Then
                        valorCalculo = calculoISRDiario / totalEnMes
                        importeReglamento86 = ptuGravada * valorCalculo
                    Else
                        importeReglamento86 = 0
                    End If

                Else
                    importeReglamento86 = 0
                End If

                .Item("51").Total += importeReglamento86
            End With


        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function

    Public Overridable Function d_51_ISPT_SegunTabla( _
    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function


End Class
