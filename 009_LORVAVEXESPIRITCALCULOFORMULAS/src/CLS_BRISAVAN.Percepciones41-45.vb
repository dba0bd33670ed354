Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

#Region "AGUINALDO"

    ''' <summary>
    ''' Calcula los importes del concepto PREMIO POR ASISTENCIA: clave 41
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' -----------------------------------------------------------------------------
    ''' Clave del concepto: 41
    ''' Descripción: PREMIO POR ASISTENCIA
    ''' Se Calcula en: Periodos NO Sindicalizados
    ''' Naturaleza del Concepto: PERCEPCION
    ''' Fórmula: 
    '''         Para los Trabajadores Sindicalizados
    '''             Si tiene Ausencias (FALTAS o INCAPACIDADES) no se Calcula ningún Concepto.
    '''             Si existe Captura Manual No se Calcula por Formula, se usa el Monto Capturado.
    '''             Si a Sueldo Integro: (SalarioMinimoDf * 10.0 % * 30.4166 )/ 2 días; (quincena)
    '''             Si a 1 Salario Mínimo General: (SALARIO_MINIMO * 10.0 % * 30.4166 ) / 2 días; (quincena)
    '''             Si a 1 Salario Mínimo General más 7.5 %: ((SALARIO_MINIMO * 10.0% * 30.4166)/ 2 días) + (SALARIO_MINIMO*7.5%/2)
    '''             Si a 1 Salario Mínimo General más 15.0 %: ((SALARIO_MINIMO * 10.0% * 30.4166)/ 2 días) + (SALARIO_MINIMO*15%/2)
    ''' Códigos:
    '''         SUELDO INTEGRO   SA
    '''         SUELDO INTEGRO VL. DGO.       SAA
    '''         SUELDO INTEGRO VL. TOT. SAB
    ''' 
    ''' Para los Trabajadores de Confianza
    '''             Si existe Captura Manual No se Calcula por Formula, se usa el Monto Capturado.
    '''             Si a Sueldo Integro: (SALARIO_MINIMO * 10.0 % * 30.4166 ) / 2 días; * 10 (quincena)
    '''             Si a 1 salario mínimo general más 7.5 %: ((SALARIO_MINIMO * 10.0% * 30.4166)/ 2 días) * 10 + (SALARIO_MINIMO * 7.5% / 2)
    '''             Si a 1 Salario Mínimo General más 15.0 %: ((SALARIO_MINIMO * 10.0% * 30.4166)/ 2 días) * 10 + (SALARIO_MINIMO * 15% / 2)
    ''' Códigos:
    '''             A Sueldo Integro CB
    '''             A Sueldo Integro Vacaciones Dorada . CAA
    '''             A Sueldo Integro Vacaciones Totales. CAB
    '''             A 1 Salario Mínimo General más 7.5 % . CEA
    '''             A 1 Salario Mínimo General más 7.5 % Vacaciones Dorada . CEB
    '''             A 1 Salario Mínimo General más 7.5 % Vacaciones Totales . CEC
    '''             A 1 Salario Mínimo General más 15% .CD
    ''' ----------------------------------------------------------------------------------
    ''' </summary>
    ''' <remarks>
    ''' Porcentaje A Sueldo Integro Y el Salario Minimo Mas un Porcentaje se determinan de los 
    ''' Periodos que Incluyan 1 de Enero para decidir el Pago a la Última Quincena de Diciembre
    ''' EL PAGO SE EFECTUARA EN LA PRIMERA QUINCENA DE ENERO (BUSCAR CLAVE DE LAS PERCEPCIONES)
    ''' </remarks>
    Public Overridable Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mPorcentaje As Double
            ' Two different bases are used. SBA, SBD, SBE and SBG use the minimum wage from
            ' GetSalarioMinimo_. SA, SB and the trust types use the global SalarioMinimoDf. The
            ' worker's own wage is not used.
            Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTra, mPer)
            Dim mSueldoDiario As Double = gPARAMS02.SalarioMinimoDf

            Dim mDiasIncapacidad As Integer = 0
            Dim mFaltas1 As Integer = 0 'Las faltas
            Dim mFaltas2 As Integer = 0
            Dim DiasIncorporado As Integer

            Dim mSql As String
            Dim mEsVacacionesDoradas As Boolean = False

            ' Manual entries take precedence in this order: Cap1 (or the Capturado flag, even when
            ' Cap1 is zero), then Cap2, then Cap3. Only the first one found is used. A captured
            ' amount is added to PGR1 and PERC and is fully taxable.
            If mCon("41").Cap1 <> 0 Or mCon("41").Capturado = True Then

                mCon("41").Total = mCon("41").Cap1
                mCon("PGR1").Total += mCon("41").Total
                mCon("PERC").Total += mCon("41").Total
                mCon("41").Exento = 0
                mCon("41").Gravado = mCon("41").Total - mCon("41").Exento

            ElseIf mCon("41").Cap2 <> 0 Then

                mCon("41").Total = mCon("41").Cap2
                mCon("PGR1").Total += mCon("41").Total
                mCon("PERC").Total += mCon("41").Total
                mCon("41").Exento = 0
                mCon("41").Gravado = mCon("41").Total - mCon("41").Exento

            ElseIf mCon("41").Cap3 <> 0 Then

                mCon("41").Total = mCon("41").Cap3
                mCon("PGR1").Total += mCon("41").Total
                mCon("PERC").Total += mCon("41").Total
                mCon("41").Exento = 0
                mCon("41").Gravado = mCon("41").Total - mCon("41").Exento

            Else

                ' Types not listed leave the factor at 0. The SA types use a fraction (0.1), while
                ' the minimum-wage types use 7.5 or 15 as plain factors. SB, SBB and SBF get a
                ' factor of 0, so their premium is 0.
                Select Case mTra.TipoTrabajador.Trim

                    Case "SA" 'SUELDO INTEGRO 
                        mPorcentaje = 0.1

                    Case "SAA", "SAB" 'SUELDO INTEGRO VACACIONES DORADAS, VACACIONES TOTALES
                        mPorcentaje = 0.1

                    Case "SB", "SBB", "SBF" 'SUELDO INTEGRO
                        mPorcentaje = 0

                    Case "SBA", "SBG" '1 SALARIO MINIMO GENERAL + 7.5%
                        mPorcentaje = 7.5

                    Case "SBD", "SBE" '1 SALARIO MINIMO GENERAL + 15%
                        mPorcentaje = 15

                End Select

                'Si tuvo faltas e incapacidades obtiene el numero de faltas para
                '   Sueldo Integro           SB,SBA....
                '   1 SMG + 7.5%             SBC,SBD...
                '   1 SMG + 15%              SBD,SBE...
                Select Case mTra.TipoTrabajador.Trim

                    Case "SBA", "SBD", "SBE", "SBG"

                        ' Each matching row counts as one occurrence. Types F and S go to
                        ' mFaltas1, which cancels the premium. Type P goes to mFaltas2 and,
                        ' together with the sick-leave rows, only reduces the premium by days.
                        ' Cutoff dates enter the filter in dd/MM/yyyy form.
                        mSql = "(cve146='" & mTra.Clave & "') and (fha194>='" & Format(mPer.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPer.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                        mFaltas1 = gdtFALTAS.Select(mSql).Length

                        mSql = "(cve146='" & mTra.Clave & "') and (fha194>='" & Format(mPer.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPer.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='P')"
                        mFaltas2 = gdtFALTAS.Select(mSql).Length

                        mSql = "(CLAVE_TRABAJADOR = '" & mTra.Clave & "') and (fecha>='" & Format(mPer.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPer.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        mDiasIncapacidad = gdtINCAPACIDADES.Select(mSql).Length

                        'Empleados de Reingreso
                        If ((mTra.UltimoMovimiento = "A") Or (mTra.UltimoMovimiento = "R")) And (mTra.FechaUltimoMov >= mPer.FechaInicial And mTra.FechaUltimoMov <= mPer.FechaFinal) Then
                            ' DateDiff with DayOfYear gives the day difference, and adding 1
                            ' counts both the movement day and the period end. A re-entry on the
                            ' 10th with a period ending on the 15th gives 6 days. The result is
                            ' then capped at 15.
                            DiasIncorporado = DateDiff(DateInterval.DayOfYear, mTra.FechaUltimoMov, mPer.FechaFinal, FirstDayOfWeek.Sunday) + 1
                            DiasIncorporado = IIf(DiasIncorporado <= 15, DiasIncorporado, 15)
                        End If

                End Select

                Select Case mTra.TipoTrabajador.Trim

                    Case "CA", "CB", "CC", "CE", "CEA", "CEB", "CEC", "CAA", "CAB" 'TRABAJADORES DE CONFIANZA

                        If ((mTra.UltimoMovimiento = "A") Or (mTra.UltimoMovimiento = "R")) And (mTra.FechaUltimoMov >= mPer.FechaInicial And mTra.FechaUltimoMov <= mPer.FechaFinal) Then
                            DiasIncorporado = mCon("DVIG").Total + mCon("DIAS").Total + mCon("DPEND").Total
                            ' A re-entered trust worker gets the half-month amount (daily value *
                            ' rate * 30 / 2) spread over 15 days and multiplied by the days in
                            ' DVIG, DIAS and DPEND. With 100, a rate of 0.1 and 6 days this gives
                            ' 150 / 15 * 6 = 60. The flag set next keeps the absence proration
                            ' below from prorating a second time.
                            mCon("41").Total = (mSueldoDiario * gPARAMS02.PremioAsistenciaCp * 30 / 2 / 15 * DiasIncorporado)
                            mEsVacacionesDoradas = True
                        Else
                            mCon("41").Total = (mSueldoDiario * gPARAMS02.PremioAsistenciaCp * 30 / 2)
                        End If

                    Case "CD" 'A 1 SALARIO MINIMO GENERAL + 15% 

                        mCon("41").Total = 0

                    Case "SA", "SAA", "SAB", "SB", "SBB", "SBF" 'SUELDO INTEGRO

                        mCon("41").Total = (mSueldoDiario * mPorcentaje * 30 / 2)

                    Case "SBA", "SBD", "SBE", "SBG" ' TODAS LAS DEMAS

                        'Si tuvo mas de una Falta Incapacidad o más de una Inasistencia
                        If mFaltas1 > 0 Then

                            mCon("41").Total = 0

                        ElseIf (mFaltas2 > 0) Or (mDiasIncapacidad > 0) Then

                            ' Zero means there was no re-entry in this period, so the full 15 days
                            ' apply before absence days are subtracted.
                            If DiasIncorporado = 0 Then

                                DiasIncorporado = 15

                            End If

                            ' The factor here is 7.5 or 15, as set above, and is used as it
                            ' stands, not divided by 100. With a minimum wage of 100 and factor
                            ' 7.5 the half-month amount is 375. Over 15 days with 2 absence days
                            ' it becomes 375 / 15 * 13 = 325.
                            mCon("41").Total = (mSalarioMinimo * mPorcentaje) / 2 / 15 * Math.Max(0, DiasIncorporado - (mFaltas2 + mDiasIncapacidad))

                        Else

                            If DiasIncorporado = 0 Then

                                mCon("41").Total = ((mSalarioMinimo * mPorcentaje) / 2)

                            Else

                                mCon("41").Total = ((mSalarioMinimo * mPorcentaje) / 2) / 15 * DiasIncorporado

                            End If

                        End If

                End Select

                'Tipo de Trabajador Comisionista
                If Mid(mTra.TipoTrabajador, 1, 1) = "C" And mTra.DiasAusentismo > 0 And Not mEsVacacionesDoradas Then

                    mCon("41").Total = (mCon("41").Total / 15) * (mCon("DVIG").Total + mCon("DIAS").Total + mCon("DPEND").Total)

                Else

                    Select Case mTra.TipoTrabajador.Trim

                        Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"

                            mCon("41").Total = (mCon("41").Total / mPer.Dias) * (mCon("DVIG").Total + mCon("DIAS").Total + mCon("DPEND").Total)

                        Case "SBA", "SBD", "SBE", "SBG"

                            'Si no ha tenido faltas injustificadas o incapacidades se le paga el importe igual que a los sueldo integros
                            If mFaltas1 = 0 And mFaltas2 = 0 And mDiasIncapacidad = 0 And DiasIncorporado = 0 Then
                                mCon("41").Total = (mCon("41").Total / mPer.Dias) * (mCon("DVIG").Total + mCon("DIAS").Total + mCon("DPEND").Total)
                            End If

                    End Select

                End If

                mCon("PGR1").Total += mCon("41").Total
                mCon("PERC").Total += mCon("41").Total
                mCon("41").Exento = 0
                mCon("41").Gravado = mCon("41").Total - mCon("41").Exento

            End If

        Catch ex As Exception
            ' The error is shown and then swallowed. Amounts already added to PGR1 or PERC before
            ' the failure stay in place, and the run goes on.
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Calcula los importes del concepto FONDO DE AHORRO APORTE TRABAJADOR: clave 42
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' ----------------------------------------------------------------------------- 
    ''' Clave del concepto: 42
    ''' Descripción: FONDO DE AHORRO APORTE TRABAJADOR
    ''' Se Calcula en: Primer Periodo de noviembre del año proceso.
    ''' Naturaleza del Concepto: PERCEPCION
    ''' Fórmula: (Sueldo Diario + ( 0.0833 * 0.4 ) ) * Días Trabajado ) * 25%
    ''' Calculo Interes: 
    '''             Códigos:    
    '''                 Sueldos Integros: SA, SAA, SAB
    '''                 Otros: Todos los demás
    '''                     SUELDO INTEGRO    SB
    '''                     MISMOS DIAS PERCEPCION TOTAL SBB
    '''                     1 SALARIO MINIMO GENERAL + 7.5% SBA
    '''                     1 SALARIO MINIMO GENERAL + 15% SBD
    ''' ----------------------------------------------------------------------------- 
    ''' </summary>
    Public Overridable Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Computes the employee savings-fund contribution, or takes the manual capture, and
        ' records all of it as exempt. The result is also copied to 67A and 67.
        Try

            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' This is the cap for one half month: minimum wage * 30.4166 * 10 * 0.13 / 2. With a
            ' minimum wage of 100 the cap is 1977.079.
            Dim mValorSMGS As Double = GetSalarioMinimo_(mTra, mPer) * 30.4166 * 10 * 0.13
            mValorSMGS = mValorSMGS / 2
            Dim mDiasPeriodo As Integer = mPer.Dias
            ' Unlike concept 41, DPEND days are not counted here.
            Dim mDiasTrabajados As Integer = mCon("DVIG").Total + mCon("DIAS").Total
            Dim mImporte As Double
            Dim mPorcentaje As Double

            Dim mInteres1 As Double
            Dim mInteres2 As Double

            ' With the Capturado flag set, only Cap1 is read; Cap2 and Cap3 are ignored. A zero
            ' Cap1 gives 0.
            If mCon("42").Capturado Then

                If mCon("42").Cap1 <> 0 Then

                    mImporte = mCon("42").Cap1

                Else

                    mImporte = 0

                End If

            Else

                ' SBC counts among the unionized types here and takes FondoAhorroSp. Every other
                ' type takes FondoAhorroCp.
                If mTra.TipoTrabajador.Trim = "SA" Or mTra.TipoTrabajador.Trim = "SAA" Or
                    mTra.TipoTrabajador.Trim = "SAB" Or mTra.TipoTrabajador.Trim = "SB" Or
                    mTra.TipoTrabajador.Trim = "SBA" Or mTra.TipoTrabajador.Trim = "SBB" Or
                    mTra.TipoTrabajador.Trim = "SBC" Or mTra.TipoTrabajador.Trim = "SBD" Or
                    mTra.TipoTrabajador.Trim = "SBE" Or mTra.TipoTrabajador.Trim = "SBF" Or
                    mTra.TipoTrabajador.Trim = "SBG" Then

                    mPorcentaje = gPARAMS02.FondoAhorroSp

                Else

                    mPorcentaje = gPARAMS02.FondoAhorroCp

                End If

                ' This full-period figure only decides which branch runs. A daily wage of 200 over
                ' 15 days at 0.13 gives 390, which is under the cap, so the rate is then applied
                ' to concepts 01 plus 20. Above the cap, the cap is prorated by worked days over
                ' 15.
                mImporte = (mTra.SueldoDiario * mDiasPeriodo) * mPorcentaje

                If mImporte <= mValorSMGS Then

                    mImporte = (mCon("01").Total + mCon("20").Total) * mPorcentaje

                Else

                    mImporte = mValorSMGS / 15 * mDiasTrabajados

                End If

                'Calcula interes por sueldo
                If mCon("05").Total >= 0 Then

                    mInteres1 = mCon("05").Total * mPorcentaje

                    If mInteres1 > mValorSMGS Then

                        ' Above the cap, the cap per period day is multiplied by the number of
                        ' days that concept 05 stands for at the worker's daily wage.
                        mInteres1 = mValorSMGS / mDiasPeriodo * (mCon("05").Total / mTra.SueldoDiario)

                    End If

                End If

                If mCon("14").Total <> 0 Then

                    mInteres2 = mCon("14").Total * mPorcentaje

                End If

                mImporte = mImporte + mInteres1 + mInteres2

            End If

            ' CE gets neither a contribution nor an exemption. 67A and 67 keep whatever they
            ' already held.
            If mTra.TipoTrabajador.Trim = "CE" Then

                mCon("42").Total = 0
                mCon("EX42").Total = 0

            Else

                ' The whole amount is exempt. It goes to EXEN and not to PGR1 or PERC.
                mCon("42").Total = mImporte
                mCon("67A").Total = mImporte
                mCon("67").Total = mImporte

                mCon("EX42").Total = mImporte
                mCon("EXEN").Total += mCon("EX42").Total
                mCon("42").Exento = mImporte
                mCon("42").Gravado = mCon("42").Total - mCon("42").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula los importes del concepto FONDO DE AHORRO DICIEMBRE: clave 42A
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' ----------------------------------------------------------------------------- 
    ''' Clave del concepto: 42A
    ''' Descripción: FONDO DE AHORRO DICIEMBRE
    ''' Se Calcula en: Primer Periodo de Diciembre del año proceso.
    ''' Naturaleza del Concepto: PERCEPCION
    ''' Fórmula:  ( Fondo de ahorro clave 42 + Interes clave 42B) * 75% 
    '''           0.75 * ( clave 42 + clave 42B)  
    ''' ----------------------------------------------------------------------------- 
    ''' </summary>
    Public Function p_42A_FONDO_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only manual captures set this concept, using the first nonzero of Cap1, Cap2 and Cap3.
        ' With none, Total keeps the value it already held and is still added to PGR1 as fully
        ' taxable. PERC is not updated.
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mCon("42A").Cap1 <> 0 Then
                mCon("42A").Total = mCon("42A").Cap1
            ElseIf mCon("42A").Cap2 <> 0 Then
                mCon("42A").Total = mCon("42A").Cap2
            ElseIf mCon("42A").Cap3 <> 0 Then
                mCon("42A").Total = mCon("42A").Cap3
            End If

            mCon("PGR1").Total += mCon("42A").Total

            mCon("42A").Exento = 0
            mCon("42A").Gravado = mCon("42A").Total - mCon("42A").Exento
        Catch ex As Exception
            MessageBox.Show("p_42A_FONDO_AHORRO_DIC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula los importes del concepto FONDO DE AHORRO DE INTERES: clave 42B
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' ----------------------------------------------------------------------------- 
    ''' Clave del concepto: 42B
    ''' Descripción: INTERES FONDO DE AHORRO
    ''' Se Calcula en: Primer Periodo de Noviembre del año Proceso.
    ''' Naturaleza del Concepto: PERCEPCION
    ''' Fórmula: ( Interes Fondo de Ahorro + Interes Fondo Ahorro @ Sueldo)  * 75%
    ''' ----------------------------------------------------------------------------- 
    ''' </summary>
    Public Function p_42B_INTERES_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The same rule as concept 42A applies: only the first nonzero capture sets Total. It is
        ' added to PGR1 as fully taxable and PERC is not updated.
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCon("42B").Cap1 <> 0 Then
                mCon("42B").Total = mCon("42B").Cap1
            ElseIf mCon("42B").Cap2 <> 0 Then
                mCon("42B").Total = mCon("42B").Cap2
            ElseIf mCon("42B").Cap3 <> 0 Then
                mCon("42B").Total = mCon("42B").Cap3
            End If

            mCon("PGR1").Total += mCon("42B").Total

            mCon("42B").Exento = 0
            mCon("42B").Gravado = mCon("42B").Total - mCon("42B").Exento
        Catch ex As Exception
            MessageBox.Show("p_42B_INTERES_FONDO_AHORRO_() : " & ex.Message)
        End Try
    End Function


#End Region

#Region "VARIOS"


    ''' <summary>
    ''' Calcula los importes del concepto VALES DE DESPENSA: clave 45
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' -----------------------------------------------------------------------------
    ''' Clave del concepto: 45
    ''' Descripción: VALES DESPENSA
    ''' Se Calcula en: Segundo Periodo Complementario cada bimestre del año proceso
    ''' Naturaleza del Concepto: PERCEPCION
    ''' Fórmula: 
    '''     Si existe Captura Manual No se Calcula por Formula, se usa el Monto Capturado.
    '''
    ''' Trabajadores Sindicalizados:
    '''                 Si a 1 salario Mínimo General: ( SALARIO_MINIMO * 12.0 % * 30.4166 ) / 30.4166 días;
    '''                 Si a Sueldo Integro: ( SALARIO_MINIMO *  14.33 % * 30.4166 ) / 30.4166 días;
    '''                 Si a 1 Salario Minimo Mas 30% : ( SALARIO_MINIMO * ( 12.0% + 30 %) * 30.4166 ) / 30.4166 días;
    ''' Códigos:
    '''         A 1 SALARIO MINIMO GENERAL         SB
    '''         A 1 SALARIO MINIMO GENERAL + 30%   SBA
    '''         SUELDO INTEGRO                     SA (SOLO PARA EL SEGUNDO PERIODO COMPLEMENTARIO DE MAYO)
    ''' 
    ''' Trabajadores de Confianza
    '''         Si a 1 Salario Minimo General: ( SALARIO_MINIMO * 15.2% ) mas 30.0 % de Compensación en base a Funciones Sobre 15.2 %.
    '''         Si a Sueldo Integro: ( SALARIO_MINIMO *  14.33 % * 30.4166 ) / 30.4166 días;
    ''' Códigos:
    '''             A 1 SALARIO MINIMO GENERAL CA
    '''             SUELDO INTEGRO CC y CE
    ''' ----------------------------------------------------------------------------------
    ''' </summary>
    ''' <remarks>
    ''' El importe máximo a Pagar por Vales de Despensa será de 15.2% de un Salario Minimo General (SMG)
    ''' Porcentaje A Sueldo Integro Y el Salario Minimo Mas un Porcentaje se determinan de los 
    ''' Periodos que Incluyan el 30 de Abril y 31 de Diciembre para decidir el Pago de Manera Bimestral
    ''' (PRIMER PERIODO DE MAYO Y PRIMER PERIODO DE DICIEMBRE) 
    ''' EL PAGO SE EFECTUARA EN EL SEGUNDO PERIODO COMPLEMENTARIO DE CADA BIMESTRE (BUSCAR CLAVE DE LAS PERCEPCIONES)
    ''' </remarks>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the grocery vouchers for the period, or takes the manual capture. The amount is
        ' capped, rounded to whole units and recorded in full as exempt.
        Try
            Dim mTra As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDiasPeriodo As Integer
            Dim mDiasTrabajados As Integer = mCon("DVIG").Total + mCon("DIAS").Total
            Dim mImporte As Double
            Dim mTope As Double
            Dim mPorcentaje As Double
            Dim mSueldoMinimo As Double
            Dim mInteres1 As Double
            Dim mImpoExe45 As Double
            Dim mDiasIncorporado As Integer
            Dim sPorc_SB As Double = 11.58
            Dim sPorc_SBA As Double = 12.13
            Dim sPorc_SBB As Double = 12.13
            Dim sPorc_SBC As Double = 12.13
            Dim sPorc_SBD As Double = 12.13

            Dim sPorc_SAC As Double = 13.23

            Dim sPorc_SAA As Double = 14.33
            Dim sPorc_SBE As Double = 14.33
            Dim sPorc_SBF As Double = 14.33
            Dim sPorc_SBG As Double = 14.33
            mDiasPeriodo = mPer.Dias

            mSueldoMinimo = GetSalarioMinimo_(mTra, mPer)

            ' The cap is 15.2 times the minimum wage, rounded to whole units. A minimum wage of
            ' 100 gives 1520.
            mTope = mSueldoMinimo * 15.2
            mTope = System.Math.Round(mTope, 0)


            ' With Capturado set, only Cap1 is read; Cap2 and Cap3 are ignored. The rounding and
            ' the exemption below still apply to a captured amount.
            If mCon("45").Capturado Then

                If mCon("45").Cap1 <> 0 Then

                    mImporte = mCon("45").Cap1

                Else

                    mImporte = 0

                End If

            Else

                ' Trabajador Sindicalizado

                'A 1 salario Mínimo General
                If mTra.TipoTrabajador.Trim = "SA" And mPer.IsMesFin Then
                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SBA
                ElseIf mTra.TipoTrabajador.Trim = "SAA" And mPer.IsMesFin Then
                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SAA
                ElseIf mTra.TipoTrabajador.Trim = "SAB" And mPer.IsMesFin Then
                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SBB
                ElseIf mTra.TipoTrabajador.Trim = "SB" And mPer.IsMesFin Then

                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SB

                ElseIf mTra.TipoTrabajador.Trim = "SBA" And mPer.IsMesFin Then

                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SBC

                ElseIf mTra.TipoTrabajador.Trim = "SBB" And mPer.IsMesFin Then

                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SBD

                ElseIf mTra.TipoTrabajador.Trim = "SBD" And mPer.IsMesFin Then

                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SAC

                ElseIf mTra.TipoTrabajador.Trim = "SBE" And mPer.IsMesFin Then

                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SBE

                ElseIf mTra.TipoTrabajador.Trim = "SBF" And mPer.IsMesFin Then

                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SBF

                ElseIf mTra.TipoTrabajador.Trim = "SBG" And mPer.IsMesFin Then

                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = mSueldoMinimo * sPorc_SBG

                End If

                ' CE is also left out of the trust-worker rule below, and its factor stays 0. Its
                ' interest is therefore 0 and the voucher ends at 0.
                If mTra.TipoTrabajador.Trim = "CE" Then
                    ' Segundo Periodo Complementario de Cada Bimestre
                    mImporte = 0

                End If


                'Trabajador de Confianza
                If mTra.TipoTrabajador.Trim <> "SA" And mTra.TipoTrabajador.Trim <> "SAA" And
                   mTra.TipoTrabajador.Trim <> "SAB" And mTra.TipoTrabajador.Trim <> "SB" And
                    mTra.TipoTrabajador.Trim <> "SBA" And mTra.TipoTrabajador.Trim <> "SBB" And
                    mTra.TipoTrabajador.Trim <> "SBD" And mTra.TipoTrabajador.Trim <> "SBE" And
                    mTra.TipoTrabajador.Trim <> "SBF" And mTra.TipoTrabajador.Trim <> "SBG" And
                    mTra.TipoTrabajador.Trim <> "CE" Then

                    ' Any type not listed, including SBC, lands here and is paid in every period.
                    ' The unionized types are paid only when IsMesFin is set.
                    mPorcentaje = gPARAMS02.ValesDespensaCp
                    mImporte = (mCon("01").Total + mCon("20").Total) * mPorcentaje
                End If

                ' The cap is applied before interest is added. Interest is capped on its own, so
                ' the sum may go above mTope.
                If mImporte > mTope Then

                    mImporte = mTope

                End If

                'Calcula interes por sueldo
                If mCon("05").Total >= 0 Then

                    mInteres1 = mCon("05").Total * mPorcentaje

                    If mInteres1 > mTope Then

                        mInteres1 = mTope / mDiasPeriodo * (mCon("05").Total / mTra.SueldoDiario)

                    End If

                End If

                mImporte = mImporte + mInteres1

                'Si la Incorporación o Reingreso fue en el Periodo
                If Mid(mTra.TipoTrabajador, 1, 1) = "S" And mPer.IsMesFin Then
                    ' This applies only to unionized types in a month-end period. A re-entry since
                    ' the first of the period's month is prorated over the calendar days of that
                    ' month.
                    If ((mTra.UltimoMovimiento = "A") Or (mTra.UltimoMovimiento = "R")) And (mTra.FechaUltimoMov >= CDate("1/" & mPer.FechaInicial.Month & "/" & mPer.FechaInicial.Year) And mTra.FechaUltimoMov <= mPer.FechaFinal) Then
                        mDiasIncorporado = DateDiff(DateInterval.DayOfYear, mTra.FechaUltimoMov, mPer.FechaFinal, FirstDayOfWeek.Sunday) + 1
                        ' A re-entry on the 20th of a 30-day month, with the period ending on the
                        ' 30th, gives 11 days, so 1200 / 30 * 11 = 440.
                        mImporte = (mImporte / Date.DaysInMonth(mPer.FechaInicial.Year, mPer.FechaInicial.Month)) * mDiasIncorporado
                    End If
                End If


            End If
            ' Rounding goes up only above .5: 440.51 becomes 441, while 440.5 stays 440.
            If (mImporte - Convert.ToDouble(Decimal.Truncate(mImporte)) > 0.5) Then
                mImporte = Decimal.Add(Decimal.Truncate(mImporte), 1)
            Else
                mImporte = Decimal.Truncate(mImporte)
            End If


            ' Concept 68 holds the same amount as 45.
            mCon("45").Total = mImporte
            mCon("68").Total = mImporte

            mTope = mSueldoMinimo * 30.4 / 2

            If mCon("45").Total <= mTope Then
                mImpoExe45 = mCon("45").Total
            Else

                mImpoExe45 = mCon("45").Total
            End If

            ' The whole voucher amount is recorded as exempt. PGR1 below therefore receives 45
            ' minus EX49, which is 0.
            mCon("EX49").Total = mImpoExe45
            mCon("EXEN").Total += mCon("EX49").Total


            mCon("PGR1").Total += (mCon("45").Total - mCon("EX49").Total)
            ' The exempt and taxable split is written to concept 45, and Gravado uses concept 45's
            ' own Total.
            mCon("45").Exento = mImpoExe45
            mCon("45").Gravado = mCon("45").Total - mCon("45").Exento
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


#End Region

End Class
