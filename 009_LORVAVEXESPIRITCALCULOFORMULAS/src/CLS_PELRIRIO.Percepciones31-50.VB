Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

    '--------------------------------------------------------
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("31").Capturado Then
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
                Dim mtoEX As Double = IIf(.Item("31").Exento_UMA, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))
                If .Item("31").Total > mtoEX Then
                    .Item("EX31").Total = mtoEX
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mtoEX
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mMtoUMA As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mMtoUMAD As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDias As Integer = DateTime.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))

                Dim mDiasLaborados As Double = CDbl(mCONCEPTOS.Item("DNOM").Total)   'DIAS NOMINA
                Dim mMtoExentoAsis As Double = mMtoUMA * mDiasLaborados
                With mCONCEPTOS.Item("40")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        'VERIFICA SI ES UN TRABAJADOR QUE ESTA EN LA EXCEPCION DE PAGO PUNTUALIDAD
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function
                        Dim mDiasVigentes As Double
                        'CALCULA EL PRORRATEO DE DIAS PARA EL CALCULO DE PUNTUALIDAD
                        If gPARAMS02.PagoVigencia = "NO" Then
                            'EL TRABAJADOR NO DEBE CONSIDERAR DIAS DE INCIDENCIAS
                            mDiasVigentes = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total _
                                                + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            'EL TRABAJADOR DEBE CONSIDERAR DIAS DE INCIDENCIAS
                            mDiasVigentes = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total _
                                                + mCONCEPTOS.Item("DPEND").Total
                        End If
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then 'Si es para Quincena
                        ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then 'Si es para Semanas
                        End If
                        Dim mPercepcionA As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            'TRABAJADOR DE CAMPO
                            If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                                'SE APLICA EL PORCENTAJE DE PERCEPCIONES ANTERIORES
                                .Total = mPercepcionA * gPARAMS02.PremioPuntualidadCp
                            ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                                'SE APLICA EL MONTO PARAMETRIZADO
                                .Total = (gPARAMS02.PremioPuntualidadCc / mDias * mDiasVigentes)
                            End If
                        Else
                            'TRABAJADOR DE OFICINA
                            If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                                'SE APLICA EL PORCENTAJE DE PERCEPCIONES ANTERIORES
                                .Total = mPercepcionA * gPARAMS02.PremioPuntualidadSp
                            ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                                'SE APLICA EL MONTO PARAMETRIZADO
                                .Total = (gPARAMS02.PremioPuntualidadSc / mDias * mDiasVigentes)
                            End If
                        End If
                        'CONTROLA EL MAXIMO EXENTO
                        If .Total >= mMtoExentoAsis Then .Total = mMtoExentoAsis
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mMtoUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mMtoUMAD As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDias As Integer = DateTime.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))

                Dim mDiasLaborados As Double = CDbl(mCONCEPTOS.Item("DNOM").Total)
                Dim mMtoExentoAsis As Double = mMtoUMA * mDiasLaborados
                With mCONCEPTOS.Item("41")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        'VERIFICA SI ES UN TRABAJADOR QUE ESTA EN LA EXCEPCION DE PAGO ASISTENCIA
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function
                        Dim mDiasVigentes As Double
                        'CALCULA EL PRORRATEO DE DIAS PARA EL CALCULO DE ASISTENCIA
                        If gPARAMS02.PagoVigencia = "NO" Then
                            'EL TRABAJADOR NO DEBE CONSIDERAR DIAS DE INCIDENCIAS
                            mDiasVigentes = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total _
                                                + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                        Else
                            'EL TRABAJADOR DEBE CONSIDERAR DIAS DE INCIDENCIAS
                            mDiasVigentes = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total _
                                                + mCONCEPTOS.Item("DPEND").Total
                        End If
                        If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then 'Si es para Quincena
                        ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then 'Si es para Semanas
                        End If
                        Dim mPercepcionA As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            'TRABAJADOR DE CAMPO
                            If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                                'SE APLICA EL PORCENTAJE DE PERCEPCIONES ANTERIORES
                                .Total = mPercepcionA * gPARAMS02.PremioAsistenciaCp
                            ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                                'SE APLICA EL MONTO PARAMETRIZADO
                                .Total = (gPARAMS02.PremioAsistenciaCc / mDias * mDiasVigentes)
                            End If
                        Else
                            'TRABAJADOR DE OFICINA
                            If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                                'SE APLICA EL PORCENTAJE DE PERCEPCIONES ANTERIORES
                                .Total = mPercepcionA * gPARAMS02.PremioAsistenciaSp
                            ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                                'SE APLICA EL MONTO PARAMETRIZADO
                                .Total = (gPARAMS02.PremioAsistenciaSc / mDias * mDiasVigentes)
                            End If
                        End If
                        'CONTROLA EL MAXIMO EXENTO
                        If .Total >= mMtoExentoAsis Then .Total = mMtoExentoAsis
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                , ByVal MOD_CALCULO As String) As Object
        Try
            Dim mPERIODo1 As CLS_PERIODO = mPERIODO
            With mTRABAJADOR
                Dim mCnCS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mMtoUMA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mTopeSalarioMinimoMes As Double = mMtoUMA * 30.4 '--> 1D
                Dim mDiasDGC As Double = mCnCS.Item("DVAC").Total + mCnCS.Item("DVAA").Total + mCnCS.Item("SEPVA").Total
                Dim mDias = DateTime.DaysInMonth(Year(mPERIODo1.FechaInicial), Month(mPERIODo1.FechaInicial))
                If MOD_CALCULO = "F" Then
                    mDiasDGC = 0
                End If
                Dim mDiasLaborados As Double = CDbl(mCnCS.Item("DNOM").Total)
                'MAXIMO EXENTO = Salario minimo 1D * Número de dias del mes * 10 * 13 %
                Dim mMtoExentoFA As Double = (mTopeSalarioMinimoMes * 10 * 0.13)
                mMtoExentoFA = ((mMtoExentoFA) / 30) * (mDiasLaborados + mDiasDGC + mCnCS.Item("SEPD").Total + mCnCS.Item("DPEND").Total + mCnCS.Item("DIASO").Total)
                Dim mDiasPeriodo = mPERIODo1.Dias

                Dim mDiasVigentes As Double
                Dim mSpAp As Double
                Dim mDiasDescansos As Double = 0
                Dim mDiasIncDesc As Double = 0

                Dim mTotalF As Double
                If mCnCS.Item("42").Capturado Then
                    mCnCS.Item("42").Total = mCnCS.Item("42").Cap1
                    mTotalF = mCnCS.Item("42").Total
                    If MOD_CALCULO = "F" And mCnCS.Item("42").IsFiniquito = False Then
                        mTotalF = 0
                        mCnCS.Item("42").Cap1 = mTotalF
                        mCnCS.Item("42").Cap2 = mTotalF
                        mCnCS.Item("42").Cap3 = mTotalF
                        mCnCS.Item("42").Total = mTotalF
                        mCnCS.Item("42").Capturado = False
                    End If
                    mCnCS.Item("42").Exento = mTotalF
                    mCnCS.Item("42").Gravado = 0 '-> Debe declarar el Total como EXENTO porque el FA está parametrizado al 13%, el Art. 32 fr. XV de la LISR, permite una exención de hasta el 13% anual del Salario Mínimo.
                Else
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function
                    '***********************************************
                    mDiasVigentes = mCnCS.Item("DVIG").Total + mDiasDGC + mCnCS.Item("SEPD").Total + mCnCS.Item("DPEND").Total
                    mDiasDescansos = mDiasDGC + mCnCS.Item("DIASC").Total + mCnCS.Item("DPEND").Total + mCnCS.Item("SEPD").Total
                    mDiasIncDesc = mCnCS.Item("DAUS").Total - mCnCS.Item("DIASO").Total
                    mDiasVigentes = mCnCS.Item("DVIG").Total + mDiasDescansos - mDiasIncDesc
                    If mDiasVigentes <= 0 Then
                        mDiasVigentes = 0
                    End If
                    mSpAp = mCnCS.Item("01").Total + mCnCS.Item("02").Total
                    '***********************************************
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        'TRABAJADOR DE OFICINA
                        If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                            'SE APLICA EL PORCENTAJE DE PERCEPCIONES ANTERIORES
                            mTotalF = mSpAp * gPARAMS02.FondoAhorroSp
                        ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                            'SE APLICA EL MONTO PARAMETRIZADO
                            mTotalF = gPARAMS02.FondoAhorroSc / mDias * mDiasVigentes
                        End If
                    Else
                        'TRABAJADOR DE CAMPO
                        If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                            'SE APLICA EL PORCENTAJE DE PERCEPCIONES ANTERIORES
                            mTotalF = mSpAp * gPARAMS02.FondoAhorroCp
                        ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                            'SE APLICA EL MONTO PARAMETRIZADO
                            mTotalF = gPARAMS02.FondoAhorroCc / mDias * mDiasVigentes
                        End If
                    End If
                    mCnCS.Item("42").Cap1 = mDiasVigentes
                    mCnCS.Item("42").Total = mTotalF
                    If MOD_CALCULO = "F" And mCnCS.Item("42").IsFiniquito = False Then
                        mTotalF = 0
                        mCnCS.Item("42").Cap1 = mTotalF
                        mCnCS.Item("42").Cap2 = mTotalF
                        mCnCS.Item("42").Cap3 = mTotalF
                        mCnCS.Item("42").Total = mTotalF
                        mCnCS.Item("42").Capturado = False
                    End If
                    If mTotalF > mMtoExentoFA Then
                        mTotalF = mMtoExentoFA
                    End If
                End If
                'FONDO DE AHORRO
                mCnCS.Item("42").Total = mTotalF
                'FONDO DE AHORRO EXENTO
                mCnCS.Item("EX42").Total = mTotalF
                mCnCS.Item("EXEN").Total += mCnCS.Item("EX42").Total

                mCnCS.Item("42").Exento = mTotalF   '*********************
                mCnCS.Item("42").Gravado = mCnCS.Item("42").Total - mCnCS.Item("42").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    '---------/-/-/-/-/-/-/---------------------------
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44")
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    '---------/-/-/-/-/-/-/---------------------------
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44A")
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
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                               , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDiasVal As Double = (
                                                .Item("DVIG").Total _
                                                + .Item("DVAC").Total _
                                                + .Item("SEPD").Total _
                                                + .Item("DPEND").Total _
                                                + .Item("DVAA").Total _
                                                + .Item("SEPVA").Total
                                            )
                    mDiasVal -= .Item("DAUS").Total - .Item("DIASO").Total
                    If mTRABAJADOR.FechaIngreso >= mPERIODO1.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO1.FechaFinal Then
                        mDiasVal = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO1.FechaFinal) + 1
                    End If
                    Dim mDias As Integer = DateTime.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial))
                    Dim mMtoExentoDe As Double = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30.4
                    Dim mDiasLaborados As Double = CDbl(mCONCEPTOS.Item("DNOM").Total)
                    mMtoExentoDe = mMtoExentoDe / mDias * (mDiasLaborados + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total + .Item("DVAA").Total + .Item("SEPVA").Total)
                    Dim mTotal As Double = 0
                    Dim mTotalE As Double
                    '*****************************************************
                    Dim mMto1 As Double = .Item("01").Total + .Item("02").Total
                    If .Item("45").Capturado Then
                        mTotal = .Item("45").Cap1
                        mTotalE = mTotal
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            'SE CONSIDERA SI ES TRABAJADOR DE CAMPO O PARA OFICINA
                            If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                                mTotal = mMto1 * gPARAMS02.ValesDespensaCp
                            ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                                mTotal = gPARAMS02.ValesDespensaCc / mDias * mDiasVal
                            End If
                        Else
                            'PARA OFICINA
                            If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                                mTotal = mMto1 * gPARAMS02.ValesDespensaSp
                            ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                                mTotal = gPARAMS02.ValesDespensaSc / mDias * mDiasVal
                            End If
                        End If
                        If mTotal > mMtoExentoDe Then mTotal = mMtoExentoDe
                        mTotalE = IIf(.Item("45").Total <= mMtoExentoDe, .Item("45").Total, mMtoExentoDe)
                    End If
                    'SINDICATO O CAJA DE AHORRO
                    .Item("45").Total = mTotal
                    'AQUI VA LA EXENCION QUE SI SE APLICA
                    .Item("49").Total = mTotalE
                    .Item("45").Gravado = .Item("45").Total - .Item("49").Exento
                    .Item("45").Exento = mTotalE
                    '*****************************************************
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '--------------------------------------------------------
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("46").Capturado Then
                    .Item("46").Total = .Item("46").Cap1
                End If
                'AQUI VA LA EXENCION QUE SI SE APLICA
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
                '*****************************************************
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    '-----------------
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("50").Capturado Then
                    .Item("50").Total = .Item("50").Cap1
                End If
                'AQUI VA LA EXENCION QUE SI SE APLICA
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
                '*****************************************************
            End With

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_ : " & ex.Message)
        End Try
    End Function

End Class
