' Computes payroll tax concepts by reading and overwriting entries of a concept collection keyed
' by string codes, chiefly each concept's Total and sometimes its Exento, Gravado, Saldo, Cap
' slots or Capturado flag. The methods keep no state of their own and return nothing, so all
' results pass between them through the collection. Some depend on running order:
' d_51F_IVA_RETENIDO_ reads the 51J total, and the special-period zeroing in d_51x_REGLAMENTO_86_
' only clears IMP1, CRED, 51 and 51A if d_51_ISPT_SA_ has already filled them. A recurring rule is
' that a manually captured value replaces the computed total, with Cap1 taking priority over Cap2
' and Cap2 over Cap3, and a zero slot counting as empty. Each method catches its own exceptions
' and shows them in a message box, which stops the rest of that method and leaves its earlier
' writes in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONFIGURACION

Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_BELVOTRA
    Implements I_FORMULARIO

#Region "Impuestos "

    ''' <summary>
    ''' Scales the period's PGR1 amount up to the fixed multiplier and looks up three tables with
    ''' that projected amount. It then computes tax, subsidy and credit, scales each back down by
    ''' isaPercepciones divided by the multiplier, and splits the net result into 51 when positive
    ''' or 51A when zero or negative.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared before the Try so that the Catch block can still read the worker's Clave for
        ' the error message.
        Dim mTrabajadorLocal As CLS_TRABAJADORc = mTRABAJADOR
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim limiteInferior As Double
            Dim montoFijo As Double
            Dim porcentajeExcedente As Double
            Dim limiteInferiorSubsidio As Double
            Dim montoFijoSubsidio As Double
            Dim porcentajeExcedenteSubsidio As Double
            Dim subsidio As Double
            Dim impuesto As Double
            Dim SubsidioAcreditable As Double
            Dim subsidioSinPlenarImp As Double
            Dim Proporcional As Double
            Dim isaPercepciones As Double
            Dim multiplicador As Double = gPARAMS02.DiasProyecta
            multiplicador = 30.4166
            ' This sum is both the divisor for the projection and the factor for scaling back.
            ' If it is zero, Double division gives Infinity or NaN instead of an exception, so
            ' the projection is set to 0 below and the scaled totals come out 0.
            isaPercepciones = mCONCEPTOSLocal("DNOM").Total + mCONCEPTOSLocal("DPEND").Total

            ' Example: PGR1 6000 and isaPercepciones 15 give 6000 / 15 * 30.4166 = 12166.64, and
            ' this projected value selects the table brackets.
            Proporcional = (mCONCEPTOSLocal("PGR1").Total / isaPercepciones) * multiplicador

            ' A captured PGR1 value overwrites PGR1.Total in the shared collection, so later
            ' methods also see it, and the projection is recomputed from it. Capturado is not
            ' checked here; only the first non-zero slot matters.
            If mCONCEPTOSLocal("PGR1").Cap1 <> 0 Then
                mCONCEPTOSLocal("PGR1").Total = mCONCEPTOSLocal("PGR1").Cap1
                Proporcional = (mCONCEPTOSLocal("PGR1").Total / isaPercepciones) * multiplicador
            ElseIf mCONCEPTOSLocal("PGR1").Cap2 <> 0 Then
                mCONCEPTOSLocal("PGR1").Total = mCONCEPTOSLocal("PGR1").Cap2
                Proporcional = (mCONCEPTOSLocal("PGR1").Total / isaPercepciones) * multiplicador
            ElseIf mCONCEPTOSLocal("PGR1").Cap3 <> 0 Then
                mCONCEPTOSLocal("PGR1").Total = mCONCEPTOSLocal("PGR1").Cap3
                Proporcional = (mCONCEPTOSLocal("PGR1").Total / isaPercepciones) * multiplicador
            End If

            ' This check comes after the capture branches because they divide by the same sum, so
            ' it also cancels any projection they recomputed.
            If isaPercepciones = 0 Then
                Proporcional = 0
            End If

            ' All three lookups use the same projected amount. Each returned row supplies
            ' LimiteInferior, CuotaFija and Excedente, where Excedente is a percentage that is
            ' divided by 100 below.
            Dim impuestoTablas As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Proporcional)
            Dim subsidioTablas As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Proporcional)
            Dim acreditableTablas As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Proporcional)

            'IMP1
            limiteInferior = impuestoTablas.LimiteInferior
            montoFijo = impuestoTablas.CuotaFija
            porcentajeExcedente = impuestoTablas.Excedente / 100

            ' Tax is the excess over the lower limit times the rate, plus the fixed quota, and it
            ' is then scaled back to the period. Example: a projection of 12166.64 with limit
            ' 10000, rate 10% and quota 500 gives 716.664, and 716.664 / 30.4166 * 15 ≈ 353.42.
            impuesto = ((Proporcional - limiteInferior) * porcentajeExcedente) + montoFijo
            mCONCEPTOSLocal("IMP1").Total = (impuesto / multiplicador) * isaPercepciones

            ' Unlike the PGR1 and CRED overrides, the IMP1 override applies only when Capturado is
            ' true.
            If mCONCEPTOSLocal("IMP1").Capturado = True Then
                If mCONCEPTOSLocal("IMP1").Cap1 <> 0 Then
                    mCONCEPTOSLocal("IMP1").Total = mCONCEPTOSLocal("IMP1").Cap1
                ElseIf mCONCEPTOSLocal("IMP1").Cap2 <> 0 Then
                    mCONCEPTOSLocal("IMP1").Total = mCONCEPTOSLocal("IMP1").Cap2
                ElseIf mCONCEPTOSLocal("IMP1").Cap3 <> 0 Then
                    mCONCEPTOSLocal("IMP1").Total = mCONCEPTOSLocal("IMP1").Cap3
                End If
            End If

            'SUBS
            limiteInferiorSubsidio = subsidioTablas.LimiteInferior
            montoFijoSubsidio = subsidioTablas.CuotaFija
            porcentajeExcedenteSubsidio = subsidioTablas.Excedente / 100

            ' The subsidy is the subsidy table's fixed quota plus the excess over its lower limit
            ' times both the tax-table rate and the subsidy-table rate. The whole amount is
            ' multiplied by gPARAMS02.FactorSubcidio and then scaled back to the period the same
            ' way as IMP1.
            subsidio = (((Proporcional - limiteInferiorSubsidio) * porcentajeExcedente * porcentajeExcedenteSubsidio) + montoFijoSubsidio) * gPARAMS02.FactorSubcidio
            mCONCEPTOSLocal("SUBS").Total = ((subsidio / multiplicador) * isaPercepciones)

            ' SUBN is the same subsidy without the factor, minus the factored subsidy, so SUBS
            ' plus SUBN equals the unfactored subsidy for the period. With a factor of 1, SUBN is
            ' 0.
            mCONCEPTOSLocal("SUBN").Total = ((((Proporcional - limiteInferiorSubsidio) * porcentajeExcedente * porcentajeExcedenteSubsidio) + montoFijoSubsidio - subsidio) / multiplicador) * isaPercepciones

            'CRED
            SubsidioAcreditable = acreditableTablas.CuotaFija
            ' The credit is only the third table's CuotaFija scaled to the period. Any non-zero
            ' CRED slot replaces it without checking Capturado.
            mCONCEPTOSLocal("CRED").Total = ((SubsidioAcreditable / multiplicador) * isaPercepciones)
            If (mCONCEPTOSLocal("CRED").Cap1 <> 0) Then
                mCONCEPTOSLocal("CRED").Total = mCONCEPTOSLocal("CRED").Cap1

            ElseIf (mCONCEPTOSLocal("CRED").Cap2 <> 0) Then
                mCONCEPTOSLocal("CRED").Total = mCONCEPTOSLocal("CRED").Cap2
            ElseIf (mCONCEPTOSLocal("CRED").Cap3 <> 0) Then
                mCONCEPTOSLocal("CRED").Total = mCONCEPTOSLocal("CRED").Cap3
            End If

            'ISR
            subsidioSinPlenarImp = mCONCEPTOSLocal("IMP1").Total - (mCONCEPTOSLocal("SUBS").Total + mCONCEPTOSLocal("CRED").Total)
            If subsidioSinPlenarImp > 0 Then
                mCONCEPTOSLocal("51").Total = subsidioSinPlenarImp
                mCONCEPTOSLocal("51A").Total = 0
            Else
                mCONCEPTOSLocal("51").Total = 0
                mCONCEPTOSLocal("51A").Total = subsidioSinPlenarImp
            End If

            ' The 51 override needs Capturado, but the 51A override below does not. Each override
            ' leaves the other concept alone, so both can end up non-zero.
            If mCONCEPTOSLocal("51").Capturado Then
                If mCONCEPTOSLocal("51").Cap1 <> 0 Then
                    mCONCEPTOSLocal("51").Total = mCONCEPTOSLocal("51").Cap1
                ElseIf mCONCEPTOSLocal("51").Cap2 <> 0 Then
                    mCONCEPTOSLocal("51").Total = mCONCEPTOSLocal("51").Cap2
                ElseIf mCONCEPTOSLocal("51").Cap3 <> 0 Then
                    mCONCEPTOSLocal("51").Total = mCONCEPTOSLocal("51").Cap3
                End If
            End If


            If mCONCEPTOSLocal("51A").Cap1 <> 0 Then
                mCONCEPTOSLocal("51A").Total = mCONCEPTOSLocal("51A").Cap1
            ElseIf mCONCEPTOSLocal("51A").Cap2 <> 0 Then
                mCONCEPTOSLocal("51A").Total = mCONCEPTOSLocal("51A").Cap2
            ElseIf mCONCEPTOSLocal("51A").Cap3 <> 0 Then
                mCONCEPTOSLocal("51A").Total = mCONCEPTOSLocal("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTrabajadorLocal.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds the 51B adjustment from concepts 30, 21 and 29 when each is marked Reglamento 86. It
    ''' spreads each taxable amount over 30 days of a year and taxes salary plus that share. The
    ''' extra tax over salary alone, divided by the share, gives a rate that is applied to the full
    ''' amount. Special periods then clear the regular tax concepts.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim impuesto02 As New CLS_IMPUESTOS
        Dim impuestoSueldos02 As New CLS_IMPUESTOS
        Dim impuesto86 As New CLS_IMPUESTOS
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim sueldoMensual As Double
            Dim ingresoAnualSueldos As Double
            Dim impuestoGravado As Double
            Dim detalleConcepto As Double
            Dim detalleConceptoAnual As Double
            Dim detalleConceptoImpuesto As Double
            Dim detalleConceptoOtros As Double
            Dim detalleConceptoAnualOtros As Double
            Dim ingresoAnualOtros As Double
            Dim dias As Integer
            Dim REGLAMENTO86_30 As Double = 0
            Dim REGLAMENTO86_21 As Double = 0
            Dim REGLAMENTO86_29 As Double = 0
            ' The day count is fixed at 30 here, unlike d_51xx_REGLAMENTO_79_, which uses the
            ' calendar days of the period's month.
            dias = 30
            sueldoMensual = mTRABAJADOR.SueldoDiario * dias
            ' impuesto02 holds the baseline tax on salary alone. Each concept's extra tax is its
            ' own ISPT, read after CalculoReglamento113SinSubsEmp_, minus this baseline.
            impuesto02.CalculoReglamento113SinSubsEmp_(sueldoMensual)


            If mCONCEPTOSLocal("30").Reglamento = 86 Then 'Primas Dominicales
                ' A captured 51B supplies only the concept-30 part here. The 21 and 29 parts are
                ' still computed, but the captured branch further down sets 51B to Cap1 and
                ' ignores them.
                If mCONCEPTOSLocal("51B").Capturado = True Then
                    REGLAMENTO86_30 = mCONCEPTOSLocal("51B").Cap1
                Else
                    detalleConcepto = mCONCEPTOSLocal("30").Total - mCONCEPTOSLocal("EX30").Total
                    ' Example: a taxable 3650 gives a share of 3650 / 365 * 30 = 300. If adding
                    ' 300 raises the tax by 45, the rate is 0.15 and the adjustment is 3650 * 0.15
                    ' = 547.50.
                    detalleConceptoAnual = detalleConcepto / 365 * dias
                    ingresoAnualSueldos = sueldoMensual + (detalleConceptoAnual)
                    impuestoSueldos02.CalculoReglamento113SinSubsEmp_(ingresoAnualSueldos)
                    impuestoGravado = impuestoSueldos02.ISPT - impuesto02.ISPT
                    ' The guard skips the division when the share is zero, for instance when the
                    ' total equals the EX30 exempt part.
                    If detalleConceptoAnual <> 0 Then
                        detalleConceptoImpuesto = impuestoGravado / detalleConceptoAnual
                        REGLAMENTO86_30 = detalleConcepto * detalleConceptoImpuesto
                    Else
                        REGLAMENTO86_30 = 0
                    End If
                    ' A captured non-zero Cap1 on either 890Z or 590Z cancels the concept-30 part.
                    If (mCONCEPTOSLocal("890Z").Capturado = True Or mCONCEPTOSLocal("590Z").Capturado = True) And (mCONCEPTOSLocal("890Z").Cap1 <> 0 Or mCONCEPTOSLocal("590Z").Cap1 <> 0) Then
                        REGLAMENTO86_30 = 0
                    End If
                End If
            Else
                REGLAMENTO86_30 = 0
            End If

            If mCONCEPTOSLocal("21").Reglamento = 86 Then 'PTU
                ' Concept 21 subtracts its exempt part EX21, while concept 29 below uses its whole
                ' total.
                detalleConceptoOtros = mCONCEPTOSLocal("21").Total - mCONCEPTOSLocal("EX21").Total
                detalleConceptoAnualOtros = detalleConceptoOtros / 365 * dias
                ingresoAnualOtros = sueldoMensual + (detalleConceptoAnualOtros)
                ' impuesto86 is shared by the 21 and 29 blocks. Each block calls
                ' CalculoReglamento113SinSubsEmp_ on it before reading ISPT.
                impuesto86.CalculoReglamento113SinSubsEmp_(ingresoAnualOtros)
                impuestoGravado = impuesto86.ISPT - impuesto02.ISPT
                If detalleConceptoAnualOtros <> 0 Then
                    detalleConceptoImpuesto = impuestoGravado / detalleConceptoAnualOtros
                    REGLAMENTO86_21 = detalleConceptoOtros * detalleConceptoImpuesto
                Else
                    REGLAMENTO86_21 = 0
                End If
            Else
                REGLAMENTO86_21 = 0
            End If

            If mCONCEPTOSLocal("29").Reglamento = 86 Then 'Fondo ahorro
                detalleConceptoOtros = mCONCEPTOSLocal("29").Total
                detalleConceptoAnualOtros = detalleConceptoOtros / 365 * dias
                ingresoAnualOtros = sueldoMensual + (detalleConceptoAnualOtros)
                impuesto86.CalculoReglamento113SinSubsEmp_(ingresoAnualOtros)
                impuestoGravado = impuesto86.ISPT - impuesto02.ISPT
                If detalleConceptoAnualOtros <> 0 Then
                    detalleConceptoImpuesto = impuestoGravado / detalleConceptoAnualOtros
                    REGLAMENTO86_29 = detalleConceptoOtros * detalleConceptoImpuesto
                Else
                    REGLAMENTO86_29 = 0
                End If
            Else
                REGLAMENTO86_29 = 0
            End If

            '51B AJUSTE ISPT 
            If mCONCEPTOSLocal("51B").Capturado = True Then
                mCONCEPTOSLocal("51B").Total = mCONCEPTOSLocal("51B").Cap1
            Else
                ' A negative computed sum is clamped to 0. A captured Cap1 is taken as it stands,
                ' with no clamp.
                mCONCEPTOSLocal("51B").Total = REGLAMENTO86_30 + REGLAMENTO86_21 + REGLAMENTO86_29
                If mCONCEPTOSLocal("51B").Total < 0 Then
                    mCONCEPTOSLocal("51B").Total = 0
                End If
            End If

            ' Applies only when IsEspecial is true and IsEspecial2 is false. It affects the totals
            ' only if d_51_ISPT_SA_ filled them earlier.
            If mPERIODO.IsEspecial = True And mPERIODO.IsEspecial2 = False Then
                mCONCEPTOSLocal("51A").Total = 0
                mCONCEPTOSLocal("51").Total = 0
                mCONCEPTOSLocal("IMP1").Total = 0
                mCONCEPTOSLocal("CRED").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 51C either from the first non-zero captured slot, or from PGR3 times the effective tax
    ''' rate of one month's salary. A negative result is moved, as a positive amount, into concept
    ''' 800, and 51C is set to 0.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim impuesto02 As New CLS_IMPUESTOS
        Dim factorISPT As Double = 0
        Try
            Dim mmCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51C")

            If mmCONCEPTO.Capturado = True Then
                If mmCONCEPTO.Cap1 <> 0 Then
                    mmCONCEPTO.Total = mmCONCEPTO.Cap1
                ElseIf mmCONCEPTO.Cap2 <> 0 Then
                    mmCONCEPTO.Total = mmCONCEPTO.Cap2
                ElseIf mmCONCEPTO.Cap3 <> 0 Then
                    mmCONCEPTO.Total = mmCONCEPTO.Cap3
                Else
                    mmCONCEPTO.Total = 0
                End If
                ' Leaving here skips the calculation. A captured 51C whose slots are all zero ends
                ' with Total 0.
                Exit Function
            End If

            ' The day count is 28 to 31 and follows the month of FechaInicial, not a fixed 30.
            ' A SueldoDiario of 0 leaves the rate at 0.
            Dim dias As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim sueldoMensual As Double = mTRABAJADOR.SueldoDiario * dias
            Dim ISPT As Double

            impuesto02.CalculoReglamento113SinSubsEmp_(sueldoMensual)
            If sueldoMensual <> 0 Then
                factorISPT = impuesto02.ISPT / sueldoMensual
            End If
            ' Example: SueldoDiario 500 in a 31-day month gives 15500. If its ISPT is 1550, the
            ' factor is 0.10, and a PGR3 of 8000 yields 800.
            ISPT = mCONCEPTOS("PGR3").Total * factorISPT

            If ISPT < 0 Then
                mCONCEPTOS("800").Total = ISPT * -1
                mmCONCEPTO.Total = 0
            Else
                mmCONCEPTO.Total = ISPT
            End If

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D Cap1 into 890Z as a positive amount when it is negative, or into 590Z
    ''' when it is positive, overwriting that concept's Total. It then clears 51D completely,
    ''' including Capturado, so a second call changes nothing.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mmCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("51D")

            If mmCONCEPTO.Capturado = True Then
                If mmCONCEPTO.Cap1 <> 0 Then
                    If mmCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mmCONCEPTO.Cap1 * -1
                    ElseIf mmCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mmCONCEPTO.Cap1
                    End If
                End If

                ' The clearing runs even when Cap1 is 0, so a captured 51D with an empty Cap1 is
                ' simply discarded.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 becomes the 51B total whether or not Capturado is
    ''' set. If all three are zero, Total keeps whatever value it already had.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCONCEPTOSLocal("51B").Cap1 <> 0 Then
                mCONCEPTOSLocal("51B").Total = mCONCEPTOSLocal("51B").Cap1
            ElseIf mCONCEPTOSLocal("51B").Cap2 <> 0 Then
                mCONCEPTOSLocal("51B").Total = mCONCEPTOSLocal("51B").Cap2
            ElseIf mCONCEPTOSLocal("51B").Cap3 <> 0 Then
                mCONCEPTOSLocal("51B").Total = mCONCEPTOSLocal("51B").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from a captured Cap1, or else deducts from every 51C balance row either its
    ''' Descuento or, when that would exceed the balance, the whole remaining Saldo.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim valor As Double
            Dim saldoRestante As Double = 0
            Dim saldo As CLS_SALDOS

            If mCONCEPTOS("51C").Capturado = True Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            ElseIf Not mSALDOS Is Nothing Then
                For Each saldo In mSALDOS

                    If saldo.ClaveConcepto = "51C" Then
                        ' Example: Saldo 1000 with Descuento 300 deducts 300 and leaves 700. Saldo
                        ' 200 with Descuento 300 deducts 200 and leaves 0.
                        valor = (saldo.Saldo - saldo.Descuento)

                        ' The += adds to whatever 51C.Total held on entry. With several 51C
                        ' rows the totals add up, and Saldo holds the sum of the rows'
                        ' remainders.
                        mCONCEPTOS("51C").Total += IIf(valor > 0, saldo.Descuento, saldo.Saldo)

                        saldoRestante += IIf(valor > 0, valor, 0)
                        mCONCEPTOS("51C").Saldo = saldoRestante
                    End If
                Next

            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero Cap slot becomes the 51E total without checking Capturado. If all slots
    ''' are zero, Total stays as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                    mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            If mCONCEPTOS("51E").Cap1 <> 0 Then
                mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap1
            ElseIf mCONCEPTOS("51E").Cap2 <> 0 Then
                mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap2
            ElseIf mCONCEPTOS("51E").Cap3 <> 0 Then
                mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51B is also written by d_51x_REGLAMENTO_86_ and d_51B_AJUSTE_ISPT_, so whichever of them
    ''' runs last sets the final value. A captured 51B takes Cap1 even when it is 0, and Exento and
    ''' Gravado are reset on every call.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            If mCONCEPTOS("51B").Capturado = True Then
                mCONCEPTOS("51B").Total = mCONCEPTOS("51B").Cap1
            End If
            mCONCEPTOS("51B").Exento = 0
            mCONCEPTOS("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51C: a captured value takes Cap1 as it stands, otherwise Total is
    ''' untouched, and Exento and Gravado always become 0.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            If mCONCEPTOS("51C").Capturado = True Then
                mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
            End If
            mCONCEPTOS("51C").Exento = 0
            mCONCEPTOS("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51D. Because d_51D_AjusteAnualIspt clears Capturado, this copy of Cap1 only
    ''' has an effect if it runs first.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            If mCONCEPTOS("51D").Capturado = True Then
                mCONCEPTOS("51D").Total = mCONCEPTOS("51D").Cap1
            End If
            mCONCEPTOS("51D").Exento = 0
            mCONCEPTOS("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern for 51E, which d_51E_ComplementoSubsidioEmpleo also writes through its slot
    ''' cascade.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            If mCONCEPTOS("51E").Capturado = True Then
                mCONCEPTOS("51E").Total = mCONCEPTOS("51E").Cap1
            End If
            mCONCEPTOS("51E").Exento = 0
            mCONCEPTOS("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' 51G is always 10% of the 01A total, with no captured override, and it is overwritten on
    ''' every call. Example: 01A 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTOSLocal As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim honorarios As Double = mCONCEPTOSLocal("01A").Total * 0.1
            mCONCEPTOSLocal("51G").Total = honorarios
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same captured-Cap1 pattern for 51H, with Exento and Gravado reset to 0.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            If mCONCEPTOS("51H").Capturado = True Then
                mCONCEPTOS("51H").Total = mCONCEPTOS("51H").Cap1
            End If
            mCONCEPTOS("51H").Exento = 0
            mCONCEPTOS("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-Cap1 pattern for 51I, with Exento and Gravado reset to 0.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            If mCONCEPTOS("51I").Capturado = True Then
                mCONCEPTOS("51I").Total = mCONCEPTOS("51I").Cap1
            End If
            mCONCEPTOS("51I").Exento = 0
            mCONCEPTOS("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unless 51J is captured, it is -16% of the 01A total. Example: 01A 10000 gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            If mCONCEPTOS("51J").Capturado = True Then
                mCONCEPTOS("51J").Total = mCONCEPTOS("51J").Cap1
            Else
                mCONCEPTOS("51J").Total = mCONCEPTOS("01A").Total * 0.16 * -1
            End If
            mCONCEPTOS("51J").Exento = 0
            mCONCEPTOS("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the 51J total, so d_51J_IVA_CAUSADO_HONORARIOS_ must run first. Unless 51F is
    ''' captured, it is two thirds of 51J with the sign flipped, so a 51J of -1600 gives about
    ''' 1066.67.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            If mCONCEPTOS("51F").Capturado = True Then
                mCONCEPTOS("51F").Total = mCONCEPTOS("51F").Cap1
            Else
                mCONCEPTOS("51F").Total = mCONCEPTOS("51J").Total / 3 * 2 * -1
            End If
            mCONCEPTOS("51F").Exento = 0
            mCONCEPTOS("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
