' Computes payroll perception amounts for concepts 41 through 45 and their R-suffixed
' counterparts, writing results into a shared concepts collection. A typical method looks up its
' concept by key. If the concept is flagged as captured, it takes a manually entered Cap value;
' otherwise it derives an amount from day counters, the worker's daily salary and rates in
' MOD_GLOBAL.gPARAMS02. Several methods read totals that other concepts must already hold (day
' counters, 14, 28, 44, 44A), and some add into running accumulators such as EXEN, EX49 and PGR1,
' so calling order and a single call per run matter. Errors surface only as a MessageBox, and no
' method returns a value.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.CONEXION
Imports LORVAVEX.ESPIRIT.BASEDATOS
Imports LORVAVEX.ESPIRIT.MOD_CONEXION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 41 amount. A captured concept takes the first nonzero of Cap1, Cap2, Cap3, or 0 if
    ''' all are zero. Otherwise it is SueldoDiario × (DVIG − DAUS) × a rate chosen by category.
    ''' Example: salary 300, DVIG 15, DAUS 2 gives 13 days, 3900 base, and 390 at a rate of 0.10.
    ''' The day count has no floor, so absences above valid days give a negative total.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalarioMinimo As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf

            Dim TotalPercepciones As Double
            TotalPercepciones = 0.0#

            Dim concepto As CLS_CONCEPTO

            concepto = mCONCEPTOS("41")

            ' Manual capture always overrides the formula, and Cap1 takes precedence over Cap2,
            ' which takes precedence over Cap3.
            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                Dim DIAS_LABORADOS As Double
                ' DVIG and DAUS must already hold this period's totals, because they are read here
                ' rather than computed.
                DIAS_LABORADOS = mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total
                TotalPercepciones = mTRABAJADOR.SueldoDiario * DIAS_LABORADOS


                ' Only a trimmed value of exactly "C" selects the Cp rate; every other category,
                ' including blank, falls to Sp.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    concepto.Total = TotalPercepciones * MOD_GLOBAL.gPARAMS02.PremioAsistenciaCp
                Else
                    concepto.Total = TotalPercepciones * MOD_GLOBAL.gPARAMS02.PremioAsistenciaSp
                End If
            End If

            ' With nothing exempt, the full amount is taxable and Gravado equals Total.
            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception

            ' The exception is swallowed after the message, so the concept keeps whatever fields
            ' were set before the failure and the caller continues.
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Mirror of p_41_PremioAsistencia working on concept 41R, with its day count taken from DVIGR
    ''' minus DAUSR. Capture precedence, category rate choice and the fully taxable result are the
    ''' same.
    ''' </summary>
    Public Function p_41_R_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SalarioMinimo As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf

            Dim TotalPercepciones As Double
            TotalPercepciones = 0.0#

            Dim concepto As CLS_CONCEPTO

            concepto = mCONCEPTOS("41R")

            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                Dim DIAS_LABORADOS As Double
                DIAS_LABORADOS = mCONCEPTOS.Item("DVIGR").Total - mCONCEPTOS.Item("DAUSR").Total
                TotalPercepciones = mTRABAJADOR.SueldoDiario * DIAS_LABORADOS


                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    concepto.Total = TotalPercepciones * MOD_GLOBAL.gPARAMS02.PremioAsistenciaCp
                Else
                    concepto.Total = TotalPercepciones * MOD_GLOBAL.gPARAMS02.PremioAsistenciaSp
                End If
            End If

            concepto.Exento = 0
            concepto.Gravado = concepto.Total - concepto.Exento
        Catch ex As Exception

            MessageBox.Show("p_41_R_PremioAsistencia : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Savings-fund contribution for concept 42. The amount is either captured (Cap1 only; Cap2 and
    ''' Cap3 are ignored) or computed as (SueldoDiario × days worked + concept 14 total) × rate. It
    ''' is then capped at half of minimum × 30.4166 × 10 × 0.13. Example: minimum 200 gives 7908.316
    ''' halved to a cap of 3954.158. In "F" mode a concept not flagged IsFiniquito is zeroed. The
    ''' final amount is fully exempt and is also posted to EX42 and added to EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)

        Try

            Dim retener As Double
            Dim LIMITE_FONDO_AHORRO As Double

            Dim DIAS_MES As Integer

            Dim DIAS_TRABAJADOS As Double = 0.0#
            Dim DIAS_DEVENGADOS_ As Double = 0.0#
            Dim DIAS_DESCANSO As Double = 0.0#
            Dim DIAS_AUSENTISMO As Double = 0.0#

            Dim TASA_FONDO_AHORRO As Double

            Dim mcPERIODO As CLS_PERIODO
            Dim mcTRABAJADOR As CLS_TRABAJADORc
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            mcPERIODO = mPERIODO
            mcTRABAJADOR = mTRABAJADOR
            mcCONCEPTOS = mCONCEPTOS

            ' The cap uses the minimum returned by GetSalarioMinimo_ for this worker and period.
            ' It is computed before either branch so it applies to captured and computed amounts
            ' alike.
            LIMITE_FONDO_AHORRO = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mcTRABAJADOR, mcPERIODO)) * 30.4166 * 10 * 0.13

            LIMITE_FONDO_AHORRO = LIMITE_FONDO_AHORRO / 2

            DIAS_MES = mcPERIODO.Dias

            If mCONCEPTOS.Item("42").Capturado = True Then
                ' A captured concept with Cap1 of zero yields 0 rather than falling back to the
                ' formula.
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    retener = mCONCEPTOS.Item("42").Total

                Else
                    retener = 0
                    mCONCEPTOS.Item("42").Total = retener
                End If


                ' In finiquito mode ("F") the concept is cleared unless it is marked IsFiniquito.
                ' Clearing Capturado as well means a later run with this collection will compute
                ' rather than reuse the entered value.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    retener = 0
                    mCONCEPTOS.Item("42").Cap1 = retener
                    mCONCEPTOS.Item("42").Cap2 = retener
                    mCONCEPTOS.Item("42").Cap3 = retener
                    mCONCEPTOS.Item("42").Total = retener
                    mCONCEPTOS.Item("42").Capturado = False
                End If


                ' These Exento and Gravado values are provisional; the block after the branches
                ' overwrites them with the capped amount.
                mcCONCEPTOS.Item("42").Exento = retener
                mcCONCEPTOS.Item("42").Gravado = mcCONCEPTOS.Item("42").Total - mcCONCEPTOS.Item("42").Exento

            Else

                DIAS_DEVENGADOS_ = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total 'Considera Septimos

                ' Rest days combine vacation, DIASC, DPEND, rest and seventh-day counters, so all
                ' of those totals must be filled before this call.
                DIAS_DESCANSO = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DDESC").Total + mCONCEPTOS.Item("SEPD").Total

                DIAS_AUSENTISMO = mCONCEPTOS.Item("DAUS").Total

                ' Example: DNOM 15, rest 2, absences 1 gives 16 days; a negative result is floored
                ' to 0 on the next line.
                DIAS_TRABAJADOS = mCONCEPTOS.Item("DNOM").Total + DIAS_DESCANSO - DIAS_AUSENTISMO

                If DIAS_TRABAJADOS <= 0 Then DIAS_TRABAJADOS = 0

                ' The rate depends on the first character of the trimmed worker type, where "S"
                ' selects the Sp rate. This differs from concept 41, which tests CategoriaFactor.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    TASA_FONDO_AHORRO = MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                Else
                    TASA_FONDO_AHORRO = MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                End If

                ' Concept 14's total is included in the base, so it must be computed first.
                ' Example: salary 250, 16 days, concept 14 of 500 gives 4500; at 0.13 that is 585,
                ' which is under the cap.
                retener = ((mcTRABAJADOR.SueldoDiario * DIAS_TRABAJADOS) + mCONCEPTOS.Item("14").Total) * TASA_FONDO_AHORRO

                ' Cap1 is overwritten with the days used, so the captured field records the
                ' computation's input.
                mcCONCEPTOS.Item("42").Cap1 = DIAS_TRABAJADOS
                mcCONCEPTOS.Item("42").Total = retener


                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    retener = 0
                    mCONCEPTOS.Item("42").Cap1 = retener
                    mCONCEPTOS.Item("42").Cap2 = retener
                    mCONCEPTOS.Item("42").Cap3 = retener
                    mCONCEPTOS.Item("42").Total = retener
                    mCONCEPTOS.Item("42").Capturado = False
                End If


            End If

            ' The cap applies after both branches. A captured value above the limit is therefore
            ' reduced as well.
            If (retener > LIMITE_FONDO_AHORRO) Then
                retener = LIMITE_FONDO_AHORRO
            End If

            mcCONCEPTOS.Item("42").Total = retener
            ' EX42 is overwritten, but EXEN is incremented. Running this method twice without EXEN
            ' being reset adds the exemption twice.
            mcCONCEPTOS.Item("EX42").Total = retener

            mCONCEPTOS.Item("EXEN").Total += mcCONCEPTOS.Item("EX42").Total

            ' Because Exento equals Total, Gravado always ends at 0 for this concept.
            mcCONCEPTOS.Item("42").Exento = retener
            mcCONCEPTOS.Item("42").Gravado = mcCONCEPTOS.Item("42").Total - mcCONCEPTOS.Item("42").Exento

        Catch ex As Exception

            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' R-suffixed mirror of p_42_FondoAhorro, using 42R, 14R and the R day counters with the same
    ''' cap, rate choice and finiquito clearing. It does not write EX42 or add to EXEN, though the
    ''' amount is still marked fully exempt.
    ''' </summary>
    Public Function p_42_R_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        Try

            Dim retener As Double
            Dim LIMITE_FONDO_AHORRO As Double

            Dim DIAS_MES As Integer

            Dim DIAS_TRABAJADOS As Double = 0.0#
            Dim DIAS_DEVENGADOS_ As Double = 0.0#
            Dim DIAS_DESCANSO As Double = 0.0#
            Dim DIAS_AUSENTISMO As Double = 0.0#

            Dim TASA_FONDO_AHORRO As Double

            Dim mcPERIODO As CLS_PERIODO
            Dim mcTRABAJADOR As CLS_TRABAJADORc
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            mcPERIODO = mPERIODO
            mcTRABAJADOR = mTRABAJADOR
            mcCONCEPTOS = mCONCEPTOS

            LIMITE_FONDO_AHORRO = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mcTRABAJADOR, mcPERIODO)) * 30.4166 * 10 * 0.13


            LIMITE_FONDO_AHORRO = LIMITE_FONDO_AHORRO / 2

            DIAS_MES = mcPERIODO.Dias

            ' Only Cap1 is honoured here; a zero Cap1 gives 0 even if Cap2 or Cap3 hold values.
            If mCONCEPTOS.Item("42R").Capturado = True Then
                If mCONCEPTOS.Item("42R").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42R").Total = mCONCEPTOS.Item("42R").Cap1
                    retener = mCONCEPTOS.Item("42R").Total

                Else
                    retener = 0
                    mCONCEPTOS.Item("42R").Total = retener
                End If

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42R").IsFiniquito = False Then
                    retener = 0
                    mCONCEPTOS.Item("42R").Cap1 = retener
                    mCONCEPTOS.Item("42R").Cap2 = retener
                    mCONCEPTOS.Item("42R").Cap3 = retener
                    mCONCEPTOS.Item("42R").Total = retener
                    mCONCEPTOS.Item("42R").Capturado = False
                End If

                mcCONCEPTOS.Item("42R").Exento = retener
                mcCONCEPTOS.Item("42R").Gravado = mcCONCEPTOS.Item("42R").Total - mcCONCEPTOS.Item("42R").Exento

            Else

                DIAS_DEVENGADOS_ = mCONCEPTOS.Item("DVIGR").Total + mCONCEPTOS.Item("DVACR").Total + mCONCEPTOS.Item("SEPDR").Total 'Considera Septimos

                DIAS_DESCANSO = mCONCEPTOS.Item("DVACR").Total + mCONCEPTOS.Item("DIASCR").Total + mCONCEPTOS.Item("DPENDR").Total + mCONCEPTOS.Item("DDESCR").Total + mCONCEPTOS.Item("SEPDR").Total

                DIAS_AUSENTISMO = mCONCEPTOS.Item("DAUSR").Total

                ' Same day formula as concept 42, floored at zero below, but built from the R
                ' counters.
                DIAS_TRABAJADOS = mCONCEPTOS.Item("DNOMR").Total + DIAS_DESCANSO - DIAS_AUSENTISMO

                If DIAS_TRABAJADOS <= 0 Then DIAS_TRABAJADOS = 0

                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    TASA_FONDO_AHORRO = MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                Else
                    TASA_FONDO_AHORRO = MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                End If

                retener = ((mcTRABAJADOR.SueldoDiario * DIAS_TRABAJADOS) + mCONCEPTOS.Item("14R").Total) * TASA_FONDO_AHORRO

                mcCONCEPTOS.Item("42R").Cap1 = DIAS_TRABAJADOS
                mcCONCEPTOS.Item("42R").Total = retener

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42R").IsFiniquito = False Then
                    retener = 0
                    mCONCEPTOS.Item("42R").Cap1 = retener
                    mCONCEPTOS.Item("42R").Cap2 = retener
                    mCONCEPTOS.Item("42R").Cap3 = retener
                    mCONCEPTOS.Item("42R").Total = retener
                    mCONCEPTOS.Item("42R").Capturado = False
                End If

            End If

            ' Captured and computed amounts are both limited to the same cap as concept 42.
            If (retener > LIMITE_FONDO_AHORRO) Then
                retener = LIMITE_FONDO_AHORRO
            End If


            mcCONCEPTOS.Item("42R").Total = retener
            mcCONCEPTOS.Item("42R").Exento = retener
            mcCONCEPTOS.Item("42R").Gravado = mcCONCEPTOS.Item("42R").Total - mcCONCEPTOS.Item("42R").Exento

        Catch ex As Exception

            MessageBox.Show("p_42_R_FondoAhorro : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 42A is taken only from captured values, using the first nonzero Cap. When not
    ''' captured, Total is left as it was. Exento and Gravado are both forced to 0 whatever Total
    ''' is.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO

            concepto = mCONCEPTOS("42A")

            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            End If

            concepto.Exento = 0
            concepto.Gravado = 0
        Catch ex As Exception

            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Concept 43 uses the first nonzero Cap without checking Capturado. If all three are zero,
    ''' Total is not reset and keeps its prior value. The resulting total is added to the PGR1
    ''' accumulator and is fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                ' The += means repeated calls add concept 43 to PGR1 again each time.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)

        End Try
    End Function
    '---------------------------------------------------------------
    Public Function p_43_R_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' R counterpart of p_43_ValesGasolina_ on concept 43R, using the same first-nonzero rule
        ' and a fully taxable result. It does not add anything to PGR1.
        Try

            With mCONCEPTOS
                If .Item("43R").Cap1 <> 0 Then
                    .Item("43R").Total = .Item("43R").Cap1
                ElseIf .Item("43R").Cap2 <> 0 Then
                    .Item("43R").Total = .Item("43R").Cap2
                ElseIf .Item("43R").Cap3 <> 0 Then
                    .Item("43R").Total = .Item("43R").Cap3
                End If
                .Item("43R").Exento = 0
                .Item("43R").Gravado = .Item("43R").Total - .Item("43R").Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_43_R_ValesGasolina_ : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Concept 44 is captured or, otherwise, copied from the balance keyed "54" in mSALDOS. If that
    ''' balance is Nothing, Total is left unchanged. Exento and Gravado are both forced to 0
    ''' regardless of the amount.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO

            concepto = mCONCEPTOS("44")


            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mSALDOS.Item("54") Is Nothing Then
                    concepto.Total = mSALDOS.Item("54").Saldo
                End If


            End If


            concepto.Exento = 0
            concepto.Gravado = 0
        Catch ex As Exception

            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Same pattern as concept 44, but for concept 44A sourced from the "54A" balance, with both
    ''' Exento and Gravado set to 0.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO

            concepto = mCONCEPTOS("44A")

            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                If Not mSALDOS.Item("54A") Is Nothing Then
                    concepto.Total = mSALDOS.Item("54A").Saldo
                End If


            End If


            concepto.Exento = 0
            concepto.Gravado = 0
        Catch ex As Exception

            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Writes concept "43", the same key p_43_ValesGasolina_ writes, so whichever runs later
    ''' decides its Total. When not captured it is concept 54's annual accumulation minus half of
    ''' concept 71. Division binds first: 10000 − 3000 / 2 = 8500. Exento and Gravado are not
    ''' touched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("43")

            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                concepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
            End If

        Catch ex As Exception

            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Writes concept 43A with exactly the same fallback formula as the worker version, reading
    ''' concepts 54 and 71 rather than any A-suffixed keys. Exento and Gravado are not set.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS("43A")

            If concepto.Capturado = True Then
                If concepto.Cap1 <> 0 Then
                    concepto.Total = concepto.Cap1
                Else
                    If concepto.Cap2 <> 0 Then
                        concepto.Total = concepto.Cap2
                    Else
                        If concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                End If
            Else
                concepto.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
            End If

        Catch ex As Exception

            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concept 44Z combines the fund returns. When not captured it is the sum of the 44, 44A and 28
    ''' totals, so those must be computed first. In both branches those three totals are then
    ''' zeroed, so a second computed call yields 0. A captured concept with all Cap values zero
    ''' keeps its prior Total.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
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

                ' Zeroing the source totals keeps the combined amount from also being reported
                ' under 44, 44A and 28.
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

    ''' <summary>
    ''' Concept 45 amount, capped at round(base × 15.2). The base is the UMA daily value when
    ''' Aplica_Uma is "SI", otherwise the minimum wage; base 100 gives a cap of 1520. The exempt
    ''' part is the lesser of Total and base × days, floored at 0. Exempt and taxable parts are then
    ''' posted to EX49, EXEN and PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim DIAS_TRABAJADOS__ As Integer
                    Dim VALE_DESPENSA__ As Double
                    Dim PORCENTAJE__ As Double
                    Dim retener As Double


                    ' The sum is stored in an Integer, so fractional day totals are rounded on
                    ' assignment. Visual Basic rounds to even, so 14.5 becomes 14.
                    DIAS_TRABAJADOS__ = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total - .Item("DAUS").Total

                    ''""""""""""""""""""""""""""""""""""""""""""
                    Dim SalarioMinimo As Double = IIf(mTRABAJADOR.Aplica_Uma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    VALE_DESPENSA__ = SalarioMinimo * 15.2
                    ' Math.Round without a mode also rounds halves to even.
                    VALE_DESPENSA__ = Math.Round(VALE_DESPENSA__, 0)

                    If mCONCEPTOS.Item("45").Capturado = True Then
                        If mCONCEPTOS.Item("45").Cap1 <> 0 Then
                            ' A captured concept uses Cap1 only; a zero Cap1 gives 0 rather than
                            ' the formula.
                            retener = mCONCEPTOS.Item("45").Cap1
                        Else
                            retener = 0
                        End If


                    Else
                        ' Here only a trimmed "S" selects the Sp rate, unlike concept 41 where "C"
                        ' selects Cp.
                        If (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                            PORCENTAJE__ = MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                            retener = mTRABAJADOR.SueldoDiario * DIAS_TRABAJADOS__ * PORCENTAJE__

                        Else
                            PORCENTAJE__ = MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                            retener = mTRABAJADOR.SueldoDiario * DIAS_TRABAJADOS__ * PORCENTAJE__

                        End If
                    End If

                    ' Captured and computed amounts are both limited to the cap.
                    If retener > VALE_DESPENSA__ Then retener = VALE_DESPENSA__

                    ' Fractions above .5 round up, and exactly .5 or below truncate. For example,
                    ' 1234.5 becomes 1234 and 1234.51 becomes 1235.
                    If (retener - Decimal.Truncate(retener)) > 0.5 Then
                        retener = Decimal.Truncate(retener) + 1
                    Else
                        retener = Decimal.Truncate(retener)
                    End If

                    .Item("45").Total = retener

                    ''--------------------------------------------------------------

                    VALE_DESPENSA__ = SalarioMinimo * DIAS_TRABAJADOS__
                    Dim EXENTO__ As Double
                    ' Example: Total 1200, base 100 and 14 days give a limit of 1400, so 1200 is
                    ' exempt. With 10 days the limit is 1000, so 1000 is exempt and 200 is
                    ' taxable.
                    EXENTO__ = IIf(.Item("45").Total <= VALE_DESPENSA__, .Item("45").Total, VALE_DESPENSA__)

                    EXENTO__ = IIf(EXENTO__ <= 0, 0, EXENTO__)

                    .Item("EX49").Total += EXENTO__
                    ' EXEN receives the whole running EX49 total, not just this call's exemption.
                    ' Any amount already in EX49 is added to EXEN again and also subtracted from
                    ' the PGR1 increment.
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                    .Item("45").Exento = EXENTO__
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' R counterpart of p_45_ValesDespensa on 45R and the R day counters, with the same cap,
    ''' rounding and exemption limit. The base always comes from GetSalarioMinimo_, with no UMA
    ''' choice, and no accumulators are updated.
    ''' </summary>
    Public Function p_45_R_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mcPERIODO As CLS_PERIODO
            Dim mcTRABAJADOR As CLS_TRABAJADORc
            Dim mcCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            mcPERIODO = mPERIODO
            mcTRABAJADOR = mTRABAJADOR
            mcCONCEPTOS = mCONCEPTOS

            With mcTRABAJADOR
                With mcCONCEPTOS
                    Dim DIAS_TRABAJADOS__ As Integer
                    Dim VALE_DESPENSA__ As Double
                    Dim PORCENTAJE__ As Double
                    Dim retener As Double

                    ' As in concept 45, the Integer target rounds any fractional day total to the
                    ' nearest whole number, with halves going to even.
                    DIAS_TRABAJADOS__ = .Item("DVIGR").Total + .Item("DVACR").Total + .Item("DIASCR").Total - .Item("DAUSR").Total

                    ''""""""""""""""""""""""""""""""""""""""""""

                    Dim SalarioMinimo As Double = MOD_FUNCIONES.GetSalarioMinimo_(mcTRABAJADOR, mcPERIODO)
                    VALE_DESPENSA__ = SalarioMinimo * 15.2
                    VALE_DESPENSA__ = Math.Round(VALE_DESPENSA__, 0)

                    '-16---------------------------------
                    If mcCONCEPTOS.Item("45R").Capturado = True Then
                        If mcCONCEPTOS.Item("45R").Cap1 <> 0 Then
                            retener = mcCONCEPTOS.Item("45R").Cap1
                        Else
                            retener = 0
                        End If
                    Else
                        If (mcTRABAJADOR.CategoriaFactor.Trim = "S") Then
                            PORCENTAJE__ = MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                            retener = mcTRABAJADOR.SueldoDiario * DIAS_TRABAJADOS__ * PORCENTAJE__
                        Else
                            PORCENTAJE__ = MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                            retener = mcTRABAJADOR.SueldoDiario * DIAS_TRABAJADOS__ * PORCENTAJE__
                        End If
                    End If

                    If retener > VALE_DESPENSA__ Then retener = VALE_DESPENSA__

                    If (retener - Decimal.Truncate(retener)) > 0.5 Then
                        retener = Decimal.Truncate(retener) + 1
                    Else
                        retener = Decimal.Truncate(retener)
                    End If

                    .Item("45R").Total = retener

                    ''--------------------------------------------------------------
                    VALE_DESPENSA__ = SalarioMinimo * DIAS_TRABAJADOS__
                    Dim EXENTO__ As Double
                    ' The exempt share is the lesser of the rounded total and base × days; the
                    ' next line raises negatives to 0.
                    EXENTO__ = IIf(.Item("45R").Total <= VALE_DESPENSA__, .Item("45R").Total, VALE_DESPENSA__)

                    EXENTO__ = IIf(EXENTO__ <= 0, 0, EXENTO__)
                    .Item("45R").Exento = EXENTO__
                    .Item("45R").Gravado = .Item("45R").Total - .Item("45R").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_R_ValesDespensa  : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 45A is reset to 0 each call and then takes Cap1 only when captured. It is added to
    ''' PGR1 as fully taxable, so repeated calls add it to PGR1 repeatedly.
    ''' </summary>
    Public Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                .Item("45A").Total = 0
                If .Item("45A").Capturado = True Then .Item("45A").Total = .Item("45A").Cap1

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
End Class
