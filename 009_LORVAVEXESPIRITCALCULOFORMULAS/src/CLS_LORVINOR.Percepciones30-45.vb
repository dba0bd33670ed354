' Computes payroll amounts for a set of concepts. Each routine reads and writes entries of the
' shared mCONCEPTOS collection, looked up by string key. A typical routine takes a captured amount
' from Cap1, Cap2 or Cap3 when Capturado is set, where the first nonzero one wins. Otherwise it
' derives Total from the day counts in DVIG, DVAC, DIASC and DAUS, the worker's daily wage and
' rates in gPARAMS02. It then splits Total into Exento and Gravado. Several routines add into the
' running totals PGR1, PGR2, PGR3 and EXEN with +=, so running one twice on the same collection
' counts its amount twice. Call order matters: p_41 can zero concept 40, and p_44Z consumes and
' zeroes 44, 44A and 28.
Imports LORVAVEX.ESPIRIT.CALCULO.BASE
Imports MINETRA.INVERT.CLS_CALCULO_NOMINA
Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO
    ' 30 AGUINALDO
#Region "PERCEPCIONES"
    ''' <summary>
    ''' Sets concept 30 as days (Cap1) times SueldoDiario, or a captured amount in Cap2. The exempt
    ''' part is 30 days of minimum wage less what EX30 already exempted this year. Example: minimum
    ''' wage 200 gives 6000; with 4000 already exempt the cap is 2000, so a Total of 5000 gives EX30
    ''' 2000, Exento 2000, Gravado 3000, and PGR2 grows by 3000.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Cap1 takes priority over Cap2. When both are zero the captured concept is paid as
            ' zero.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then 'Total Anual 
                    ' Cap1 is a number of days, so Total scales with the daily wage.
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then 'Total Bimestral
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    ' Captured with no amounts means nothing is paid, even if Cap1 was derived
                    ' earlier.
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                'Se deja activa la formual original
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            'Exento
            Dim mEXENTO As Double = 0
            ' The exemption ceiling is recomputed on every run from the minimum wage for this
            ' worker and period.
            mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30 '30 dias de salario minimo
            ' Subtracting the annual accumulation spreads one yearly ceiling across all payments
            ' made in the year.
            mEXENTO -= mANUALES("EX30").AcumuladoAnual 'Exento ya aplicado en el Año
            ' Once the year's exemption is used up, the remainder can go negative. The floor at
            ' zero stops a negative exemption from making the taxable part larger than Total.
            mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)
            ' Only the excess over the remaining ceiling becomes taxable. A Total equal to the
            ' ceiling is fully exempt.
            If mCONCEPTOS("30").Total > mEXENTO Then
                mCONCEPTOS("EX30").Total = mEXENTO
                ' EX30 must be written before this line, because the difference added to PGR2
                ' reads it back.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mEXENTO
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                ' EX30 equals Total on this branch, so the amount added to PGR2 is always zero
                ' here.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            ' The exception is swallowed after the message. Any fields already written stay as
            ' they were, and the caller continues.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ' 31 PTU PAGO
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Handles concept 31 with a flat exemption of 15 days of minimum wage per call. Unlike
        ' concept 30, nothing already exempted earlier in the year is subtracted. When the concept
        ' is not captured, Total keeps whatever value it already had.
        Try

            With mCONCEPTOS
                ' Formula Original de Importacion Excell (se dejo sin validacion, no se ajustan actualizaciones)
                If mCONCEPTOS("31").Capturado Then
                    ' Cap1, Cap2 and Cap3 are checked in that order, and each one is copied to
                    ' Total as a plain amount.
                    If mCONCEPTOS("31").Cap1 <> 0 Then     '// Captura Monto Total Pagado
                        mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap1
                    ElseIf mCONCEPTOS("31").Cap2 <> 0 Then '// Captura Dias trabajador y Sueldo de Prestacion 
                        'ASIGNAR EL CALCULO
                        mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap2
                    ElseIf mCONCEPTOS("31").Cap3 <> 0 Then '// Captura Sueldo Prestacion Mensual
                        mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap3
                    Else
                        mCONCEPTOS("31").Total = 0
                    End If
                End If
                'EXENTO
                Dim mEXENTO As Double = 0
                ' Example: minimum wage 200 gives 3000. A Total of 4500 then yields EX31 3000,
                ' Exento 3000 and Gravado 1500, and PGR3 grows by 1500.
                mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If mCONCEPTOS("31").Total > mEXENTO Then
                    mCONCEPTOS("EX31").Total = mEXENTO
                    mCONCEPTOS("PGR3").Total += mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                    mCONCEPTOS("31").Exento = mEXENTO
                    mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
                Else
                    mCONCEPTOS("EX31").Total = mCONCEPTOS("31").Total
                    mCONCEPTOS("PGR3").Total += mCONCEPTOS("31").Total - mCONCEPTOS("EX31").Total
                    mCONCEPTOS("31").Exento = mCONCEPTOS("31").Total
                    mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ' 31A COMPENSACION PTU
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 31A is fully taxable. Its whole Total is added to PGR2, including a Total left
        ' from before when the concept is not captured.
        Try
            ' Formula Original de Importacion Excell (se dejo sin validacion, no se ajustan actualizaciones)
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    ' Cap3 holds a total amount and overrides the product below. Otherwise Cap1
                    ' and Cap2 are multiplied, so if either is zero the result is zero.
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3 'Monto Total
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2 'Dias * Sueldo Prestaciones
                    End If
                End If
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ' 32B GRATIFICACION RETIRO
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 32B is fully taxable. Cap1 wins over Cap2, and if it is not captured, the
        ' existing Total is used as is.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                ' The whole amount goes into PGR2 because Exento is fixed at zero.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ' 40 PREMIO DE PUNTUALIDAD
    ' PREMIO DE PUNTUALIDAD DE 3 DIAS DE SUELDO: SE PAGA A TODOS LOS COMPAÑEROS QUE NO HAYAN FALTADO NI MAS DE 3 DIAS EN 3 MESES.
    ' PREMIO DE ASISTENCIA DE 4 DIAS DE SUELDO:  SE PAGA A TODOS LOS COMPAÑEROS QUE NO HAYAN FALTADO NI MAS DE 4 DIAS AL MES (SE DEBEN CONSIDERAR RETARDOS)
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' For concept 40, a captured amount is used as given and is never cleared by this
        ' routine's own rule. It can still be cleared later by p_41_PremioAsistencia.
        Try
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mSMG As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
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
                    'Calcula Faltas Retardos
                    Dim mSENTENCIA As String = "(cve146='" & mTRABAJADOR2.Clave.Trim & "') and (fha194>='" & Format(mPERIODO2.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO2.FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    ' gdtFALTAS is filtered by worker Clave, the period's dates and tipo 'R'. Only
                    ' the row count is kept.
                    Dim mREGISTROS() As DataRow = gdtFALTAS.Select(mSENTENCIA)
                    Dim mRETARDOS As Double = mREGISTROS.Length
                    mSENTENCIA = "(cve146='" & mTRABAJADOR2.Clave.Trim & "') and (fha194>='" & Format(mPERIODO2.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO2.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','S'))"
                    ' The second filter counts rows of tipo F or S in the same range. Any such row
                    ' cancels the award below.
                    Dim mREGISTROS2() As DataRow = gdtFALTAS.Select(mSENTENCIA)
                    Dim mFALTAS As Integer = mREGISTROS2.Length
                    'CALCULA DIAS DEL PREMIO
                    Dim mSUELDO_ASIS As Double = 0
                    'Calcula Dias a Pagar Vigentes+Vacaciones+Incapacidades-Ausencias
                    mSUELDO_ASIS = mTRABAJADOR2.SueldoDiario * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total - mCONCEPTOS("DAUS").Total)
                    ' Category "C" uses the Cp rate and every other category uses Sp. At a rate of
                    ' 0.1, the 4500 example pays 450.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = mSUELDO_ASIS * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = mSUELDO_ASIS * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioPuntualidadSp
                    End If
                    Dim mNUM_AREA As Double = mRETARDOS / 3
                    ' The award is zeroed when DIASR reaches 3 or more, or when at least one F/S
                    ' row was found in the period.
                    If mCONCEPTOS("DIASR").Total >= 3 Or mFALTAS > 0 Then 'Mas de 3 Retardos
                        .Total = 0
                    End If
                End If
                ' Concept 40 is always fully taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ' 41 PREMIO DE ASISTENCIA
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Mirrors p_40_PremioPuntualidad for concept 41, using the Cp/Sp attendance rates and a
        ' threshold of 4.
        Try
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mSMG As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
            ' These are declared outside the branches because the cancellation check below runs
            ' after them. On the captured path they stay zero, so only DIASR can cancel a captured
            ' amount.
            Dim mRETARDOS As Double
            Dim mFALTAS As Integer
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
                    'Calcula Faltas Retardos
                    Dim mSENTENCIA As String = "(cve146='" & mTRABAJADOR2.Clave.Trim & "') and (fha194>='" & Format(mPERIODO2.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO2.FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    Dim mREGISTROS() As DataRow = gdtFALTAS.Select(mSENTENCIA)
                    mRETARDOS = mREGISTROS.Length
                    mSENTENCIA = "(cve146='" & mTRABAJADOR2.Clave.Trim & "') and (fha194>='" & Format(mPERIODO2.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO2.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','S'))"
                    Dim mREGISTROS2() As DataRow = gdtFALTAS.Select(mSENTENCIA)
                    mFALTAS = mREGISTROS2.Length
                    'CALCULA DIAS DEL PREMIO
                    Dim mSUELDO_ASIS As Double = 0
                    'Calcula Dias a Pagar Vigentes+Vacaciones+Incapacidades-Ausencias
                    mSUELDO_ASIS = mTRABAJADOR2.SueldoDiario * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total - mCONCEPTOS("DAUS").Total)
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        'CP 7   PREMIO DE ASISTENCIA: CAJEROS, LOCUTORES, VENDEDORES                                                    VACACIONES DE 20 DIAS AL AÑO
                        'SP 8   PREMIO DE ASISTENCIA: VENDEDOR EN AUTOMOVIL, CAJERA(OS) DE FINES DE SEMANA, REPORTEROS, CAMAROGRAFOS      VACACIONES DE 17 DIAS AL AÑO
                        .Total = mSUELDO_ASIS * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = mSUELDO_ASIS * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaSp
                    End If
                End If
                Dim mNUM_AREA As Double = mRETARDOS / 4
                ' This check sits outside the captured branch, so a captured concept 41 is also
                ' zeroed once DIASR reaches 4.
                If mCONCEPTOS("DIASR").Total >= 4 Or mFALTAS > 0 Then 'Mas de 4 Retardos
                    .Total = 0
                    ' This also clears concept 40, so it must run after
                    ' p_40_PremioPuntualidad. Its Total, Exento and Gravado are all cleared.
                    mCONCEPTOS("40").Total = 0
                    mCONCEPTOS("40").Exento = 0
                    mCONCEPTOS("40").Gravado = 0
                End If
                ' Whatever the path, concept 41 ends fully taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ' 42 FONDO DE AHORRO SI ES EMPRESA 1
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        ' Concept 42 is fully exempt. Total is capped at half of minimum wage × 30.4166 × 10 ×
        ' 0.13, and Total, EX42 and Exento are all set to the capped amount, so Gravado ends at
        ' zero.
        Try
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mEXENTO As Double
            Dim mSMG As Double = GetSalarioMinimo_(mTRABAJADOR2, mPERIODO2)
            ' Example: minimum wage 200 gives 200 × 30.4166 × 10 × 0.13 = 7908.316, and the
            ' halving on the next line makes the cap 3954.158.
            Dim mVECES_SMG As Double = mSMG * 30.4166 * 10 * 0.13 'No debe superar un monto al año por salario minimo 0.13 10 veces smg
            mVECES_SMG = mVECES_SMG / 2
            Dim mTOTAL_DIAS As Integer = mPERIODO2.Dias
            With mCONCEPTOS("42")
                If mCONCEPTOS("42").Capturado Then
                    ' Only Cap1 counts on the captured path. Amounts in Cap2 or Cap3 alone produce
                    ' zero.
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        ' EMPRESA=1
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        mEXENTO = mCONCEPTOS("42").Total
                    Else
                        mEXENTO = 0
                        mCONCEPTOS("42").Total = mEXENTO
                    End If
                    ' In mode "F", a concept not flagged IsFiniquito is cleared completely. Its
                    ' captures are reset and Capturado is turned off, so a later run takes the
                    ' derived path.
                    If (MOD_CALCULO = "F") And mCONCEPTOS("42").IsFiniquito = False Then
                        mEXENTO = 0
                        mCONCEPTOS("42").Cap1 = mEXENTO
                        mCONCEPTOS("42").Cap2 = mEXENTO
                        mCONCEPTOS("42").Cap3 = mEXENTO
                        mCONCEPTOS("42").Total = mEXENTO
                        mCONCEPTOS("42").Capturado = False
                    End If
                    mCONCEPTOS2("42").Exento = mEXENTO
                    mCONCEPTOS2("42").Gravado = mCONCEPTOS2("42").Total - mCONCEPTOS2("42").Exento
                Else
                    Dim mDiasVig As Double = mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("SEPD").Total ' VIGENTES + VACACIONES PAGADAS                              
                    Dim mDiasVacaciones As Double = mCONCEPTOS2("DVAC").Total
                    Dim mDiasIncapacidad As Double = mCONCEPTOS2("DIASC").Total
                    Dim mDiasIncapacidadPendientes As Double = mCONCEPTOS2("DPEND").Total
                    Dim mDiasDescontar As Double = mCONCEPTOS2("DDESC").Total
                    Dim mDiasSEPD As Double = mCONCEPTOS2("SEPD").Total
                    Dim mDiasAusencia As Double = mCONCEPTOS2("DAUS").Total
                    Dim mTasaFondoAhorro As Double
                    'Calcula Dias a Pagar Vigentes+Vacaciones+Incapacidades-Ausencias
                    mDiasVig = mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DIASC").Total - mDiasAusencia
                    ' Excess absences could make the day count negative. It is floored at zero so
                    ' the fund never goes negative.
                    If mDiasVig <= 0 Then mDiasVig = 0
                    'Calcula el Fondo de Ahorro
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then 'TIPO DE TRABAJADOR SINDICALIZADO
                        mTasaFondoAhorro = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                    Else 'TIPO DE TRABAJADOR CONFIANZA
                        mTasaFondoAhorro = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                    End If
                    mEXENTO = mTRABAJADOR2.SueldoDiario * mDiasVig * mTasaFondoAhorro
                    ' Cap1 records the days used, so the derived base stays visible on the
                    ' concept.
                    mCONCEPTOS2("42").Cap1 = mDiasVig
                    mCONCEPTOS2("42").Total = mEXENTO
                    If ((MOD_CALCULO = "F") And mCONCEPTOS("42").IsFiniquito = False) Then
                        mEXENTO = 0
                        mCONCEPTOS("42").Cap1 = mEXENTO
                        mCONCEPTOS("42").Cap2 = mEXENTO
                        mCONCEPTOS("42").Cap3 = mEXENTO
                        mCONCEPTOS("42").Total = mEXENTO
                        mCONCEPTOS("42").Capturado = False
                    End If
                End If
                ' The cap applies to both captured and derived amounts.
                If mEXENTO > mVECES_SMG Then
                    mEXENTO = mVECES_SMG
                End If

                mCONCEPTOS2("42").Total = mEXENTO
                mCONCEPTOS2("EX42").Total = mEXENTO
                ' EX42 is added into the running EXEN total, so this routine must run once per
                ' calculation.
                mCONCEPTOS2("EXEN").Total += mCONCEPTOS2("EX42").Total
                mCONCEPTOS2("42").Exento = mEXENTO
                mCONCEPTOS2("42").Gravado = mCONCEPTOS2("42").Total - mCONCEPTOS2("42").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ' 42A INTERESES FONDO DE AHORRO
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' A captured concept 42A takes its first nonzero capture. Otherwise Total is left
        ' unchanged. Exento and Gravado are both forced to zero whatever the Total is.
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
    ' 43 VALES GASOLINA
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' The Capturado flag is not checked here. The first nonzero capture sets Total, and if all
        ' three are zero, Total keeps its prior value. The whole amount is taxable and goes into
        ' PGR1.
        Try
            With mCONCEPTOS
                If mCONCEPTOS("43").Cap1 <> 0 Then
                    mCONCEPTOS("43").Total = mCONCEPTOS("43").Cap1
                ElseIf mCONCEPTOS("43").Cap2 <> 0 Then
                    mCONCEPTOS("43").Total = mCONCEPTOS("43").Cap2
                ElseIf mCONCEPTOS("43").Cap3 <> 0 Then
                    mCONCEPTOS("43").Total = mCONCEPTOS("43").Cap3
                End If

                mCONCEPTOS("PGR1").Total += mCONCEPTOS("43").Total
                mCONCEPTOS("43").Exento = 0
                mCONCEPTOS("43").Gravado = mCONCEPTOS("43").Total - mCONCEPTOS("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DEDUCCIONES"
    ''' <summary>
    ''' When not captured, concept 44 is taken from saldo "54" in mSALDOS. If that saldo is absent,
    ''' Total is left unchanged.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("44")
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
                ElseIf mSALDOS("54") IsNot Nothing Then
                    ' The saldo balance replaces Total outright. It is not added to it.
                    .Total = mSALDOS("54").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_44_DevolucionFondoAhorroTrabajador, but for concept 44A and saldo "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("44A")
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
                ElseIf mSALDOS("54A") IsNot Nothing Then
                    .Total = mSALDOS("54A").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, concept 43 is the annual accumulation of concept 54 minus half of concept
    ''' 71's Total. Example: 10000 − 3000 / 2 = 8500. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 43A uses the same formula as the routine above, so with the same inputs both produce
    ''' the same Total. Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 44Z combines 44, 44A and 28 and then zeroes all three, so it must run after the
    ''' routines that set them. Example: 1200 + 1200 + 300 = 2700.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' If it is captured but all captures are zero, there is no fallback to zero, so
                ' the previous Total remains.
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
                ' The sources are zeroed even when 44Z was captured. This keeps their amounts from
                ' appearing twice in the same run.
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
#End Region
#Region "VALES"
    ' 45 VALES DE DESPENSA
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Declared outside the Try so that the Catch handler can put the worker's Clave in its
        ' message.
        Dim mTRABAJADOR2 As CLS_TRABAJADORc = Nothing
        Try
            Dim mPERIODO2 As CLS_PERIODO = mPERIODO
            mTRABAJADOR2 = mTRABAJADOR
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' CInt rounds the fractional day total to the nearest integer, with halves going to
            ' the even number. Example: 14.5 days becomes 14.
            Dim mDIASALM As Integer = CInt(mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DIASC").Total - mCONCEPTOS2("DAUS").Total)
            Dim mSMG As Double = GetSalarioMinimo_(mTRABAJADOR2, mPERIODO2)
            Dim mTOTAL_SMG As Double = mSMG * 15.2  ' Salario Minimo por 15.2 dias
            'Redondeo 
            mTOTAL_SMG = Math.Round(mTOTAL_SMG, 0)
            Dim mEXENTO As Double
            Dim mPORC_VALES As Double
            ' On the captured path only Cap1 counts, and it is taken as a finished amount, not a
            ' rate.
            If mCONCEPTOS("45").Capturado Then
                If mCONCEPTOS("45").Cap1 <> 0 Then
                    mEXENTO = mCONCEPTOS("45").Cap1
                Else
                    mEXENTO = 0
                End If
            Else
                ' Category "S" selects the Sp rate and anything else selects Cp.
                If mTRABAJADOR2.CategoriaFactor.Trim = "S" Then
                    mPORC_VALES = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                Else
                    mPORC_VALES = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                End If
                mEXENTO = mTRABAJADOR2.SueldoDiario * mDIASALM * mPORC_VALES
            End If
            'Redondeo
            If mEXENTO - Decimal.Truncate(mEXENTO) > 0.5 Then
                mEXENTO = Decimal.Truncate(mEXENTO) + 1
            Else
                mEXENTO = Decimal.Truncate(mEXENTO)
            End If


            '05.45  VALES DESPENSA
            mCONCEPTOS2("45").Total = mEXENTO
            ' The exempt ceiling is the minimum wage times the paid days. This replaces the
            ' rounded 15.2-day value computed earlier.
            mTOTAL_SMG = mSMG * mDIASALM
            ' The exempt part is the smaller of Total and the ceiling. Example: minimum wage 200
            ' over 15 days gives a ceiling of 3000, so a Total of 3500 yields EX49 3000, and PGR1
            ' grows by 500.
            Dim mEXENTO2 As Double = IIf(mCONCEPTOS2("45").Total <= mTOTAL_SMG, mCONCEPTOS2("45").Total, mTOTAL_SMG)
            mCONCEPTOS2("EX49").Total = mEXENTO2
            mCONCEPTOS2("EXEN").Total += mCONCEPTOS2("EX49").Total 'Se suma Importe Gravable Anaual
            ' Only the part above the ceiling is added to PGR1, and the exempt part was already
            ' added to EXEN on the line above.
            mCONCEPTOS2("PGR1").Total += mCONCEPTOS2("45").Total - mCONCEPTOS2("EX49").Total
            mCONCEPTOS2("45").Exento = mEXENTO2
            mCONCEPTOS2("45").Gravado = mCONCEPTOS2("45").Total - mCONCEPTOS2("45").Exento


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

End Class
