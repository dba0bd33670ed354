' Computes one worker's payroll concept totals for a period, working in place on the shared
' concepts collection that the caller passes in. The perception formulas take a concept's amount
' from its first nonzero captured value, add it to PGR1 and mark it fully Gravado. The 51
' deduction formulas read PGR1.Total, so they only see perceptions that were added before they
' run. They look up rows of tax tables 113, 114 and 115, write IMP1, CRED and sometimes SUBS, and
' then split the net amount into 51 when positive or 51A when negative, with captured values
' taking precedence. Any exception is shown in a message box and swallowed, so totals already
' written remain.
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class CLS_TALVIVEL

    Implements I_FORMULARIO

    ''' <summary>
    ''' Cap1 is multiplied by SueldoDiario and by 0.4, Cap2 only by SueldoDiario, and Cap3 is used
    ''' as a direct amount; the first nonzero one wins. Example: SueldoDiario 250 with Cap1 2 gives
    ''' 250 × 0.4 × 2 = 200, and with only Cap2 2 gives 500. If all three are zero, Total keeps
    ''' whatever value it already had and that value is still added to PGR1.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTrab = mTRABAJADOR
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTrab.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTrab.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' PGR1 is accumulated with +=, so running this formula twice on the same
                ' collection adds the amount twice.
                .Item("PGR1").Total += .Item("46").Total
                ' With Exento forced to 0, Gravado always ends equal to Total.
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With

        Catch EX As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & EX.Message())
        End Try
    End Function

    ''' <summary>
    ''' All three captured fields are direct amounts, with Cap1 taking precedence over Cap2 and Cap2
    ''' over Cap3. Zero captures leave the previous Total in place, and that Total is then added to
    ''' PGR1.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
        Catch EX As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & EX.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same capture-precedence rule as the formulas above: the first nonzero Cap becomes Total,
    ''' Total is added to PGR1, and the whole amount is Gravado.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & EX.Message())
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B from concepts 31 and 31A, but only for those whose Reglamento is 86. Each
    ''' amount is spread to one month and added on top of a monthly reference salary. The rise in
    ''' ISPT over the reference tax, divided by that monthly share, gives a rate that is applied to
    ''' the full taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'ESTE REGLAMENTO 86 ES PARA PTU

        Dim mISPT_Normal As New CLS_IMPUESTOS
        Dim mISPT_NORMAL_PROYE As New CLS_IMPUESTOS
        Dim mISPT_PROYEC_PROYEC As New CLS_IMPUESTOS

        Try


            Dim mCCONCEPTOS = mCONCEPTOS


            Dim mNumeroDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim mImpuestoPTU As Double = 0

            'EL SUELDO REFERENCIA
            Dim mSUELDO_REFERENCIA = mTRABAJADOR.SueldoDiario * 30


            'CALCULO DEL ISPT NORMAL
            mISPT_Normal.CalculoReglamento113SinSubsEmp_(mSUELDO_REFERENCIA)

            ' Example: SueldoDiario 300 gives a reference of 9000. If 31 is 3650 with EX31 0, the
            ' monthly share is 3650/365 × 30.4 = 304. If ISPT rises by 30.4 over the reference
            ' tax, the rate is 0.1 and 365 is added.
            If mCCONCEPTOS.Item("31").Reglamento = 86 Then
                ' For 31 the EX31 total is subtracted first; the 31A branch below taxes its whole
                ' Total.
                Dim M31_GRAVABLE = mCCONCEPTOS.Item("31").Total - mCCONCEPTOS.Item("EX31").Total
                Dim M31_DTR = (M31_GRAVABLE / 365) * 30.4
                Dim M31_prorateada = mSUELDO_REFERENCIA + M31_DTR
                mISPT_NORMAL_PROYE.CalculoReglamento113SinSubsEmp_(M31_prorateada)
                Dim M31_ISPT = mISPT_NORMAL_PROYE.ISPT - mISPT_Normal.ISPT
                Dim M31_TASA_PTU As Double
                ' A zero monthly share means a zero taxable amount; skipping here avoids dividing
                ' by zero and adds nothing.
                If M31_DTR <> 0 Then
                    M31_TASA_PTU = M31_ISPT / M31_DTR
                    mImpuestoPTU += (M31_GRAVABLE * M31_TASA_PTU)
                Else
                    mImpuestoPTU += 0
                End If
            Else : mImpuestoPTU += 0
            End If

            If mCCONCEPTOS.Item("31A").Reglamento = 86 Then
                Dim B31_GRAVABLE = mCCONCEPTOS.Item("31A").Total
                Dim BM31_DTR = (B31_GRAVABLE / 365) * 30.4
                Dim B31_prorateada = mSUELDO_REFERENCIA + BM31_DTR
                mISPT_NORMAL_PROYE.CalculoReglamento113SinSubsEmp_(B31_prorateada)
                Dim M31_ISPT = mISPT_NORMAL_PROYE.ISPT - mISPT_Normal.ISPT
                Dim M31_TASA_PTU As Double
                If BM31_DTR <> 0 Then
                    M31_TASA_PTU = M31_ISPT / BM31_DTR
                    mImpuestoPTU += (B31_GRAVABLE * M31_TASA_PTU)
                Else
                    mImpuestoPTU += 0
                End If
            Else : mImpuestoPTU += 0
            End If


            ' Plain assignment rather than accumulation, so 51B is 0 when neither concept uses
            ' Reglamento 86.
            mCCONCEPTOS.Item("51B").Total = mImpuestoPTU

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Taxes PGR1.Total directly with the table named by the period's Tabla_Ispt, with no
    ''' projection or proration. The net of IMP1 minus CRED goes to 51 or 51A. Example: IMP1 500 and
    ''' CRED 120 give 51 = 380; IMP1 100 and CRED 150 give 51A = -50, so 51A keeps its negative
    ''' sign.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABJ As CLS_TRABAJADORc
        Try
            TRABJ = mTRABAJADOR
            Dim mCONCEPTO = mCONCEPTOS
            Dim mTotalPercepcionesPartidas = mCONCEPTO.Item("PGR1").Total
            Dim mCalculoISPT As Double
            Dim mSubsidio As Double
            Dim mImpuestoDEL_DIA As Double

            mCalculoISPT = 0
            mSubsidio = 0
            ' A zero or negative PGR1 skips the table lookups, leaving both IMP1 and CRED at 0.
            If mTotalPercepcionesPartidas > 0 Then
                mCalculoISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), mTotalPercepcionesPartidas)
                mSubsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), mTotalPercepcionesPartidas)
            End If


            mCONCEPTO.Item("IMP1").Total = mCalculoISPT
            mCONCEPTO.Item("CRED").Total = mSubsidio

            mImpuestoDEL_DIA = mCONCEPTO.Item("IMP1").Total - mCONCEPTO.Item("CRED").Total

            ' A net of exactly zero matches neither branch, so 51 and 51A keep whatever values
            ' they had before this call.
            If mImpuestoDEL_DIA > 0 Then
                mCONCEPTO.Item("51").Total = mImpuestoDEL_DIA
                mCONCEPTO.Item("51A").Total = 0
            ElseIf mImpuestoDEL_DIA < 0 Then
                mCONCEPTO.Item("51").Total = 0
                mCONCEPTO.Item("51A").Total = mImpuestoDEL_DIA
            End If

            ' A captured 51 zeroes 51A. When every Cap is 0, the computed 51 stays in place.
            If mCONCEPTO.Item("51").Capturado Then
                mCONCEPTO.Item("51A").Total = 0
                If mCONCEPTO.Item("51").Cap1 <> 0 Then
                    mCONCEPTO.Item("51").Total = mCONCEPTO.Item("51").Cap1
                ElseIf mCONCEPTO.Item("51").Cap2 <> 0 Then
                    mCONCEPTO.Item("51").Total = mCONCEPTO.Item("51").Cap2
                ElseIf mCONCEPTO.Item("51").Cap3 <> 0 Then
                    mCONCEPTO.Item("51").Total = mCONCEPTO.Item("51").Cap3
                End If
            End If

            ' This check runs after the 51 override, so when both concepts are flagged as
            ' captured, 51A wins and 51 is zeroed.
            If mCONCEPTO.Item("51A").Capturado Then
                mCONCEPTO.Item("51").Total = 0
                If mCONCEPTO.Item("51A").Cap1 <> 0 Then
                    mCONCEPTO.Item("51A").Total = mCONCEPTO.Item("51A").Cap1
                ElseIf mCONCEPTO.Item("51A").Cap2 <> 0 Then
                    mCONCEPTO.Item("51A").Total = mCONCEPTO.Item("51A").Cap2
                ElseIf mCONCEPTO.Item("51A").Cap3 <> 0 Then
                    mCONCEPTO.Item("51A").Total = mCONCEPTO.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & TRABJ.Clave.Trim() & "): " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Projects a monthly income to read the tax tables. At month end it settles against what has
    ''' already been accumulated; otherwise it prorates by days worked. Example: 4000 accumulated
    ''' over 15 days plus 4000 this period over 15 days, with DiasProyecta 30.4, gives a base of
    ''' 8000/30 × 30.4 ≈ 8106.67. With LimiteInferior 5000, Excedente 10 and CuotaFija 300, monthly
    ''' tax is 610.67 and IMP1 is 610.67/30.4 × 15 ≈ 301.32.
    ''' </summary>
    Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABJ As CLS_TRABAJADORc
        Try
            TRABJ = mTRABAJADOR
            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO01 As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS02 As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mLimiteInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mISPT_MENSUAL As Double
            Dim mIPSTRetenidoAnterior As Double
            Dim mISPTDELMES As Double
            Dim mSubsidioAplicado02x As Double
            Dim mRESTODELMES As Double
            Dim mPERIODO_PERCEPCIONES As Double

            Dim mSubsidioAplicado As Double
            Dim mDiferencia_Subsidio As Double
            Dim mCreditoLinea As Double
            Dim mTabla115 As CLS_TABLAS_IMPUESTOS
            Dim mTabla114 As CLS_TABLAS_IMPUESTOS
            Dim mTabla113 As CLS_TABLAS_IMPUESTOS
            Dim NumeroDiasMes As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
            Dim mNumeroDiasTrabajdados As Double


            ' This period's days count DVIG, DPEND, DVAC, DIASC and SEPD, minus DAUS. The
            ' accumulated days on the next line count only DVIG, DPEND and DVAC.
            mNumeroDiasTrabajdados =
                        +mConceptos_.Item("DVIG").Total +
                        mConceptos_.Item("DPEND").Total +
                        mConceptos_.Item("DVAC").Total +
                        mConceptos_.Item("DIASC").Total +
                        mConceptos_.Item("SEPD").Total

            mNumeroDiasTrabajdados -= mConceptos_.Item("DAUS").Total
            Dim mNumeroDiasTrabajdadosAcumulado As Double = mCONCEPTOS02.Item("DVIG").AcumuladoMensual + mCONCEPTOS02.Item("DPEND").AcumuladoMensual + mCONCEPTOS02.Item("DVAC").AcumuladoMensual

            Dim mNumeroDiasCalculo As Double = mNumeroDiasTrabajdados + mNumeroDiasTrabajdadosAcumulado


            If mConceptos_.Item("PGR1").Total > 0 Then
                If mPERIODO01.IsMesFin Then

                    ' At month end the real monthly total is taxed as it stands. It becomes 0 when
                    ' this period has no days, even if the month has accumulated income.
                    mPERIODO_PERCEPCIONES = IIf(mNumeroDiasTrabajdados > 0, mCONCEPTOS02.Item("PGR1").AcumuladoMensual + mConceptos_.Item("PGR1").Total, 0)

                Else

                    ' IIf evaluates both branches, so this Double division still runs when days
                    ' are 0. It yields infinity or NaN rather than an error, and 0 is then chosen.
                    ' The numerator includes the accumulated month, and the divisor counts the
                    ' accumulated days as well as this period's days.
                    mPERIODO_PERCEPCIONES = IIf(mNumeroDiasTrabajdados > 0, ((mCONCEPTOS02.Item("PGR1").AcumuladoMensual + mConceptos_.Item("PGR1").Total) / mNumeroDiasCalculo * NumeroDiasMes), 0)

                End If

                ' A captured PGR1 replaces both Total and the tax base. The captured amount is
                ' then treated as the monthly figure and is not projected.
                If mConceptos_.Item("PGR1").Cap1 <> 0 Then
                    mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Cap1
                    mPERIODO_PERCEPCIONES = mConceptos_.Item("PGR1").Total
                ElseIf mConceptos_.Item("PGR1").Cap2 <> 0 Then
                    mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Cap2
                    mPERIODO_PERCEPCIONES = mConceptos_.Item("PGR1").Total
                ElseIf mConceptos_.Item("PGR1").Cap3 <> 0 Then
                    mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Cap3
                    mPERIODO_PERCEPCIONES = mConceptos_.Item("PGR1").Total
                End If


                mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPERIODO_PERCEPCIONES)
                mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPERIODO_PERCEPCIONES)
                mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPERIODO_PERCEPCIONES)

                ' Excedente is stored as a percentage, so it is divided by 100 before being
                ' applied to the amount above LimiteInferior.
                mLimiteInferior = mTabla113.LimiteInferior
                mCuotaFija = mTabla113.CuotaFija
                mExcedente = mTabla113.Excedente / 100

                mISPT_MENSUAL = ((mPERIODO_PERCEPCIONES - mLimiteInferior) * mExcedente) + mCuotaFija


                ' At month end, tax already accumulated in the month is subtracted, which can make
                ' IMP1 negative. Otherwise the monthly tax is scaled by this period's days over
                ' DiasProyecta.
                If mPERIODO01.IsMesFin Then
                    mISPTDELMES = mISPT_MENSUAL - mCONCEPTOS02.Item("IMP1").AcumuladoMensual
                Else
                    mISPTDELMES = mISPT_MENSUAL / NumeroDiasMes * mNumeroDiasTrabajdados
                End If

                mConceptos_.Item("IMP1").Total = mISPTDELMES

                'Reglamento 113
                If mConceptos_.Item("IMP1").Capturado Then
                    If mConceptos_.Item("IMP1").Cap1 <> 0 Then
                        mConceptos_.Item("IMP1").Total = mConceptos_.Item("IMP1").Cap1
                    ElseIf mConceptos_.Item("IMP1").Cap2 <> 0 Then
                        mConceptos_.Item("IMP1").Total = mConceptos_.Item("IMP1").Cap2
                    ElseIf mConceptos_.Item("IMP1").Cap3 <> 0 Then
                        mConceptos_.Item("IMP1").Total = mConceptos_.Item("IMP1").Cap3
                    End If
                End If

                ' SUBS is zeroed in this path, so the net computed further down reduces to IMP1
                ' minus CRED.
                mConceptos_.Item("SUBS").Total = 0
                ' The credit comes from the CuotaFija of the table-115 row and follows the same
                ' month-end or proration rule as IMP1.
                mSubsidioAplicado02x = mTabla115.CuotaFija

                If mPERIODO01.IsMesFin Then
                    mSubsidioAplicado02x -= mCONCEPTOS02.Item("CRED").AcumuladoMensual
                Else
                    mSubsidioAplicado02x = mSubsidioAplicado02x / NumeroDiasMes * mNumeroDiasTrabajdados
                End If
                mConceptos_.Item("CRED").Total = mSubsidioAplicado02x


                ' Unlike IMP1, the credit override does not check Capturado: any nonzero Cap
                ' replaces the computed credit.
                If mConceptos_.Item("CRED").Cap1 <> 0 Then
                    mConceptos_.Item("CRED").Total = mConceptos_.Item("CRED").Cap1
                ElseIf mConceptos_.Item("CRED").Cap2 <> 0 Then
                    mConceptos_.Item("CRED").Total = mConceptos_.Item("CRED").Cap2
                ElseIf mConceptos_.Item("CRED").Cap3 <> 0 Then
                    mConceptos_.Item("CRED").Total = mConceptos_.Item("CRED").Cap3
                End If


            Else

                ' With no positive perceptions everything is zeroed, the net becomes 0, and so 51
                ' and 51A keep their earlier values.
                mConceptos_.Item("IMP1").Total = 0
                mConceptos_.Item("SUBS").Total = 0
                mConceptos_.Item("CRED").Total = 0

            End If
            mDiferencia_Subsidio = mConceptos_.Item("IMP1").Total - (mConceptos_.Item("SUBS").Total + mConceptos_.Item("CRED").Total)


            If mDiferencia_Subsidio > 0 Then
                mConceptos_.Item("51").Total = mDiferencia_Subsidio
                mConceptos_.Item("51A").Total = 0
            ElseIf mDiferencia_Subsidio < 0 Then
                mConceptos_.Item("51").Total = 0
                mConceptos_.Item("51A").Total = mDiferencia_Subsidio
            End If

            ' A negative IMP1 is moved to 800 as a positive amount and both 51 and 51A are
            ' cleared. Example: IMP1 of -40 gives 800 = 40.
            If mConceptos_.Item("IMP1").Total < 0 Then
                mConceptos_.Item("800").Total = mConceptos_.Item("IMP1").Total * -1
                mConceptos_.Item("51").Total = 0
                mConceptos_.Item("51A").Total = 0
            End If




            ' A month-end negative balance is scaled by the month's days over DiasProyecta.
            ' Example: 51A of -60, 30 days and DiasProyecta 30.4 give -60/30.4 × 30 ≈ -59.21.
            If mPERIODO01.IsMesFin And mConceptos_.Item("51A").Total < 0 Then
                mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Total / NumeroDiasMes * mNumeroDiasCalculo
            End If

            ' The capture overrides run last, so they replace every computed value. 51A is
            ' evaluated second and therefore wins when both are captured.
            If mConceptos_.Item("51").Capturado Then
                mConceptos_.Item("51A").Total = 0
                If mConceptos_.Item("51").Cap1 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap1
                ElseIf mConceptos_.Item("51").Cap2 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap2
                ElseIf mConceptos_.Item("51").Cap3 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap3
                End If
            End If

            If mConceptos_.Item("51A").Capturado Then
                mConceptos_.Item("51").Total = 0
                If mConceptos_.Item("51A").Cap1 <> 0 Then
                    mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap1
                ElseIf mConceptos_.Item("51A").Cap2 <> 0 Then
                    mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap2
                ElseIf mConceptos_.Item("51A").Cap3 <> 0 Then
                    mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap3
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & TRABJ.Clave.Trim() & "): " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Taxes a whole-month projection and spreads the pending tax evenly over the periods left in
    ''' the month. The projection assumes every remaining period earns what this one did.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TRABJ As CLS_TRABAJADORc
        Try
            TRABJ = mTRABAJADOR
            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO01 As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS02 As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mLimiteInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mISPT_MENSUAL As Double
            Dim mIPSTRetenidoAnterior As Double
            Dim mISPTDELMES As Double
            Dim mRENTDELMES As Double
            Dim mCreditoLinea As Double
            Dim mPERIODO_PERCEPCIONES As Double
            Dim mTabla115 As CLS_TABLAS_IMPUESTOS
            Dim mTabla114 As CLS_TABLAS_IMPUESTOS
            Dim mTabla113 As CLS_TABLAS_IMPUESTOS


            ' Counts the periods left in the month, including this one. Example: 4 periods with
            ' SecuenciaActual 2 gives 3. The value is floored at 1 so the later divisions never
            ' divide by zero.
            Dim mNumeroMesCalculo As Integer = mPERIODO01.SecuenciasMes - mPERIODO01.SecuenciaActual + 1

            If mNumeroMesCalculo <= 0 Then mNumeroMesCalculo = 1

            ' A captured PGR1 uses only Cap1 and becomes the month base directly. If Cap1 is 0,
            ' Total becomes 0 and the zeroing branch below is taken.
            If mConceptos_.Item("PGR1").Capturado Then
                mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Cap1
                mPERIODO_PERCEPCIONES = mConceptos_.Item("PGR1").Total
            Else
                ' Example: PGR1 2000 with 3 periods remaining and 2000 accumulated gives a
                ' projected month of 8000.
                mPERIODO_PERCEPCIONES = (mConceptos_.Item("PGR1").Total * mNumeroMesCalculo) + mCONCEPTOS02.Item("PGR1").AcumuladoMensual
            End If


            ' The test uses this period's Total, not the projected base, so income accumulated
            ' earlier is not taxed here when the current period is 0.
            If mConceptos_.Item("PGR1").Total > 0 Then

                mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPERIODO_PERCEPCIONES)
                mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPERIODO_PERCEPCIONES)
                mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPERIODO_PERCEPCIONES)

                If mConceptos_.Item("IMP1").Capturado Then
                    mConceptos_.Item("IMP1").Total = mConceptos_.Item("IMP1").Cap1
                Else
                    mLimiteInferior = mTabla113.LimiteInferior
                    mCuotaFija = mTabla113.CuotaFija
                    mExcedente = mTabla113.Excedente / 100

                    mISPT_MENSUAL = ((mPERIODO_PERCEPCIONES - mLimiteInferior) * mExcedente) + mCuotaFija

                    ' Subtracting the tax already accumulated this month leaves the amount still
                    ' pending for the month.
                    mConceptos_.Item("IMP1").Total = mISPT_MENSUAL - mCONCEPTOS02.Item("IMP1").AcumuladoMensual

                End If

                If mConceptos_.Item("CRED").Capturado Then
                    mConceptos_.Item("CRED").Total = mConceptos_.Item("CRED").Cap1
                Else
                    mCreditoLinea = mTabla115.CuotaFija
                    mConceptos_.Item("CRED").Total = mCreditoLinea - mCONCEPTOS02.Item("CRED").AcumuladoMensual

                End If

                ' Both the computed and the captured IMP1 and CRED are divided by the remaining
                ' periods, so a captured Cap1 is also split. Example: 900 pending over 3 periods
                ' gives 300.
                mConceptos_.Item("IMP1").Total = mConceptos_.Item("IMP1").Total / mNumeroMesCalculo
                mConceptos_.Item("CRED").Total = mConceptos_.Item("CRED").Total / mNumeroMesCalculo


            Else

                mConceptos_.Item("IMP1").Total = 0
                mConceptos_.Item("CRED").Total = 0
                mConceptos_.Item("SUBS").Total = 0

            End If

            mIPSTRetenidoAnterior = mConceptos_.Item("IMP1").Total - mConceptos_.Item("CRED").Total


            ' A net of exactly zero leaves 51 and 51A unchanged.
            If mIPSTRetenidoAnterior > 0 Then
                mConceptos_.Item("51").Total = mIPSTRetenidoAnterior
                mConceptos_.Item("51A").Total = 0
            ElseIf mIPSTRetenidoAnterior < 0 Then
                mConceptos_.Item("51").Total = 0
                mConceptos_.Item("51A").Total = mIPSTRetenidoAnterior
            End If

            ' A captured 51 forces 51A to 0. The 51A check that follows can in turn zero 51, so
            ' 51A wins when both are captured.
            If mConceptos_.Item("51").Capturado Then

                If mConceptos_.Item("51").Cap1 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap1
                ElseIf mConceptos_.Item("51").Cap2 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap2
                ElseIf mConceptos_.Item("51").Cap3 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap3
                End If

                mConceptos_.Item("51A").Total = 0

            End If

            If mConceptos_.Item("51A").Capturado Then

                If mConceptos_.Item("51A").Cap1 <> 0 Then

                    mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap1
                ElseIf mConceptos_.Item("51A").Cap2 <> 0 Then
                    mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap2
                ElseIf mConceptos_.Item("51A").Cap3 <> 0 Then
                    mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap3
                End If

                mConceptos_.Item("51").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABJ.Clave.Trim() & "): " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Builds the month base from this period's income, the accumulated income, and SueldoDiario
    ''' for the days still to come. Before month end it prorates tax and credit by this period's
    ''' days. Only SEMANAL and QUINCENAL categories get computed amounts; for any other category the
    ''' non-captured IMP1 and CRED keep their previous values.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        'Aplica el subsidio mensual y diferencia

        Dim TRABJ As CLS_TRABAJADORc
        Try
            TRABJ = mTRABAJADOR
            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO01 As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS02 As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mLimiteInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mISPT_MENSUAL As Double
            Dim mIPSTRetenidoAnterior As Double
            Dim mISPTDELMES As Double
            Dim mRENTDELMES As Double
            Dim mCreditoLinea As Double
            Dim mPERIODO_PERCEPCIONES As Double
            Dim mTabla115 As CLS_TABLAS_IMPUESTOS
            Dim mTabla114 As CLS_TABLAS_IMPUESTOS
            Dim mTabla113 As CLS_TABLAS_IMPUESTOS
            Dim mMes_ As Integer

            Dim mNumeroMesCalculo As Double = mPERIODO01.SecuenciasMes - mPERIODO01.SecuenciaActual + 1

            If mNumeroMesCalculo <= 0 Then mNumeroMesCalculo = 1

            Dim mNumeroDiasCalculoDias As Integer
            ' Any category other than SEMANAL is treated as 15 days per period.
            mNumeroDiasCalculoDias = IIf(mPERIODO01.Categoria = "SEMANAL", 7, 15)
            Dim mSubcidioDeQuincena As Double

            ' Gives the days after the current period. Example: quincenal with 2 periods in the
            ' month and SecuenciaActual 1 gives 2 × 15 − 15 = 15. At month end it is 0.
            mSubcidioDeQuincena = IIf(mPERIODO01.IsMesFin, 0, mNumeroMesCalculo * mNumeroDiasCalculoDias)
            If mSubcidioDeQuincena > 0 Then mSubcidioDeQuincena -= mNumeroDiasCalculoDias

            Dim mNumeroDiasMes As Double

            ' This counts the days from the current period to the end of the month, 30 in the
            ' example above. Because the period count is at least 1, the value is nonzero outside
            ' month end, which keeps the divisions below safe.
            mNumeroDiasMes = IIf(mPERIODO01.IsMesFin, 0, mNumeroMesCalculo * mNumeroDiasCalculoDias)

            Dim mNumeroDiasCalculo As Integer = mPERIODO01.SecuenciasMes * mNumeroDiasCalculoDias

            Dim DiasTranajadosLinea = mConceptos_.Item("DVIG").Total + mConceptos_.Item("SEPD").Total +
                                     mConceptos_.Item("DVAC").Total

            ' Assigning to an Integer rounds any fractional day counts.
            Dim mDiasTranajadosTotal As Integer = DiasTranajadosLinea +
                                                 mCONCEPTOS02.Item("DVIG").AcumuladoMensual + mCONCEPTOS02.Item("SEPD").AcumuladoMensual +
                                                 mCONCEPTOS02.Item("DVAC").AcumuladoMensual


            If mConceptos_.Item("PGR1").Capturado Then
                mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Cap1
                mPERIODO_PERCEPCIONES = mConceptos_.Item("PGR1").Total
            Else
                ' Example: PGR1 4500, nothing accumulated, SueldoDiario 300 and 15 future days
                ' give a base of 4500 + 4500 = 9000.
                mPERIODO_PERCEPCIONES = mConceptos_.Item("PGR1").Total + mCONCEPTOS02.Item("PGR1").AcumuladoMensual _
                                                                       + TRABJ.SueldoDiario * mSubcidioDeQuincena
            End If

            If mConceptos_.Item("PGR1").Total > 0 Then

                mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mPERIODO_PERCEPCIONES)
                mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mPERIODO_PERCEPCIONES)
                mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mPERIODO_PERCEPCIONES)


                If mConceptos_.Item("IMP1").Capturado Then
                    mConceptos_.Item("IMP1").Total = mConceptos_.Item("IMP1").Cap1
                Else
                    mLimiteInferior = mTabla113.LimiteInferior
                    mCuotaFija = mTabla113.CuotaFija
                    mExcedente = mTabla113.Excedente / 100

                    mISPT_MENSUAL = ((mPERIODO_PERCEPCIONES - mLimiteInferior) * mExcedente) + mCuotaFija


                    ' The weekly non-month-end path subtracts the accumulated IMP1 before
                    ' prorating, while the quincenal path below prorates the full monthly tax. In
                    ' every branch, zero days give 0.
                    If mPERIODO01.Categoria = "SEMANAL" Then

                        If mPERIODO01.IsMesFin Then
                            If mDiasTranajadosTotal + DiasTranajadosLinea = 0 Then
                                mConceptos_.Item("IMP1").Total = 0

                            Else
                                mConceptos_.Item("IMP1").Total = mISPT_MENSUAL - mCONCEPTOS02.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If mDiasTranajadosTotal + DiasTranajadosLinea = 0 Then
                                mConceptos_.Item("IMP1").Total = 0
                            Else
                                mConceptos_.Item("IMP1").Total = (mISPT_MENSUAL - mCONCEPTOS02.Item("IMP1").AcumuladoMensual) /
                                                                 mNumeroDiasMes * DiasTranajadosLinea
                            End If

                        End If

                    End If


                    If mPERIODO01.Categoria = "QUINCENAL" Then

                        If mPERIODO01.IsMesFin Then

                            If mDiasTranajadosTotal + DiasTranajadosLinea = 0 Then
                                mConceptos_.Item("IMP1").Total = 0
                            Else
                                mConceptos_.Item("IMP1").Total = mISPT_MENSUAL - mCONCEPTOS02.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If mDiasTranajadosTotal + DiasTranajadosLinea = 0 Then
                                mConceptos_.Item("IMP1").Total = 0

                            Else
                                ' Example: monthly tax 1200, mNumeroDiasMes 30 and 15 days this
                                ' period give IMP1 = 600.
                                mConceptos_.Item("IMP1").Total = (mISPT_MENSUAL / mNumeroDiasMes * DiasTranajadosLinea)


                            End If

                        End If


                    End If

                End If

                If mConceptos_.Item("CRED").Capturado Then
                    mConceptos_.Item("CRED").Total = mConceptos_.Item("CRED").Cap1
                Else

                    mCreditoLinea = mTabla115.CuotaFija


                    ' A table-115 row with no positive CuotaFija grants no credit. Credit already
                    ' given this month is reversed by a negative CRED of the same size.
                    If mCreditoLinea > 0 Then

                        If mPERIODO01.Categoria = "SEMANAL" Then

                            If mPERIODO01.IsMesFin Then
                                If mDiasTranajadosTotal + DiasTranajadosLinea = 0 Then
                                    mConceptos_.Item("CRED").Total = 0
                                Else
                                    mConceptos_.Item("CRED").Total = mCreditoLinea - mCONCEPTOS02.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If mDiasTranajadosTotal + DiasTranajadosLinea = 0 Then
                                    mConceptos_.Item("CRED").Total = 0
                                Else
                                    mConceptos_.Item("CRED").Total = (mCreditoLinea - mCONCEPTOS02.Item("CRED").AcumuladoMensual) /
                                                                 mNumeroDiasMes * DiasTranajadosLinea
                                End If
                            End If

                        End If

                        If mPERIODO01.Categoria = "QUINCENAL" Then

                            If mPERIODO01.IsMesFin Then
                                If mDiasTranajadosTotal + DiasTranajadosLinea = 0 Then
                                    mConceptos_.Item("CRED").Total = 0
                                Else
                                    mConceptos_.Item("CRED").Total = mCreditoLinea - mCONCEPTOS02.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If mDiasTranajadosTotal + DiasTranajadosLinea = 0 Then
                                    mConceptos_.Item("CRED").Total = 0
                                Else
                                    mConceptos_.Item("CRED").Total = mCreditoLinea / mNumeroDiasMes * DiasTranajadosLinea
                                End If
                            End If

                        End If

                    Else

                        mConceptos_.Item("CRED").Total = 0


                        If mCONCEPTOS02.Item("CRED").AcumuladoMensual > 0 Then
                            mConceptos_.Item("CRED").Total = mCONCEPTOS02.Item("CRED").AcumuladoMensual * -1
                        End If


                    End If

                End If


            Else

                mConceptos_.Item("IMP1").Total = 0
                mConceptos_.Item("CRED").Total = 0


            End If

            mIPSTRetenidoAnterior = mConceptos_.Item("IMP1").Total - mConceptos_.Item("CRED").Total


            If mIPSTRetenidoAnterior > 0 Then
                mConceptos_.Item("51").Total = mIPSTRetenidoAnterior
                mConceptos_.Item("51A").Total = 0
            ElseIf mIPSTRetenidoAnterior < 0 Then
                mConceptos_.Item("51").Total = 0
                mConceptos_.Item("51A").Total = mIPSTRetenidoAnterior
            End If

            ' Before month end a negative balance is not paid out. Both 51 values are cleared and
            ' CRED is set equal to IMP1 so the net is zero. Example: IMP1 80 and CRED 120 end as
            ' CRED 80 with 51A = 0.
            If Not mPERIODO01.IsMesFin And mConceptos_.Item("51A").Total <> 0 Then

                mConceptos_.Item("51").Total = 0
                mConceptos_.Item("51A").Total = 0
                mConceptos_.Item("CRED").Total = mConceptos_.Item("IMP1").Total


            End If


            ' A month-end negative balance is scaled by the days worked over the month's total
            ' period days. Example: -100 with 28 of 30 days gives about -93.33.
            If mPERIODO01.IsMesFin And mConceptos_.Item("51A").Total < 0 Then

                mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Total / mNumeroDiasCalculo _
                                                * (mCONCEPTOS02.Item("DVIG").AcumuladoMensual + mCONCEPTOS02.Item("SEPD").AcumuladoMensual + DiasTranajadosLinea)

            End If

            ' A captured 51 zeroes 51A, and a captured 51A, checked afterwards, zeroes 51.
            If mConceptos_.Item("51").Capturado Then

                If mConceptos_.Item("51").Cap1 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap1
                ElseIf mConceptos_.Item("51").Cap2 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap2
                ElseIf mConceptos_.Item("51").Cap3 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap3
                End If

                mConceptos_.Item("51A").Total = 0

            End If

            If mConceptos_.Item("51A").Capturado Then

                If mConceptos_.Item("51A").Cap1 <> 0 Then
                    mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap1
                ElseIf mConceptos_.Item("51A").Cap2 <> 0 Then
                    mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap2
                ElseIf mConceptos_.Item("51A").Cap3 <> 0 Then
                    mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap3
                End If

                mConceptos_.Item("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen (" & TRABJ.Clave.Trim() & "): " & ex.Message())
        End Try
    End Function
    ''' <summary>
    ''' Projects a monthly income from a daily rate, taxes it with the 113 row, takes SUBS and SUBN
    ''' from the 114 row and CRED from the 115 row, and then prorates each amount back to the days
    ''' in this period.
    ''' </summary>
    Overridable Function d_51_ISPT_SA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'en sistemas adicionales. NO HAY QUINCENA EN LA TABLA DE LEY ISR

        Dim TRABJ As CLS_TRABAJADORc
        Try
            TRABJ = mTRABAJADOR
            Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mLimiteInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mLimiteInferiorSubs As Double
            Dim mCuotaFijaSubs As Double
            Dim mExcedenteSubs As Double
            Dim mISR_proyec As Double
            Dim mIPSTRetenidoAnterior As Double
            Dim mISPTDELMES As Double
            Dim mCreditoLinea As Double
            Dim mTabla115 As CLS_TABLAS_IMPUESTOS
            Dim mTabla114 As CLS_TABLAS_IMPUESTOS
            Dim mTabla113 As CLS_TABLAS_IMPUESTOS
            Dim NumeroDiasMes As Double = MOD_GLOBAL.gPARAMS02.DiasProyecta
            ' The configured DiasProyecta is replaced by this fixed value, so every projection and
            ' proration in this formula uses 30.4166.
            NumeroDiasMes = 30.4166

            ' Days for this formula are DNOM plus DPEND. Example: 3000 over 10 days projects to
            ' 3000/10 × 30.4166 ≈ 9125.
            Dim mNumeroDiasTrabajadoImpuesto = mConceptos_.Item("DNOM").Total + mConceptos_.Item("DPEND").Total
            Dim mProyeccionMensual = mConceptos_.Item("PGR1").Total / mNumeroDiasTrabajadoImpuesto * NumeroDiasMes

            If mConceptos_.Item("PGR1").Cap1 <> 0 Then
                mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Cap1
                mProyeccionMensual = mConceptos_.Item("PGR1").Total / mNumeroDiasTrabajadoImpuesto * NumeroDiasMes
            ElseIf mConceptos_.Item("PGR1").Cap2 <> 0 Then
                mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Cap2
                mProyeccionMensual = mConceptos_.Item("PGR1").Total / mNumeroDiasTrabajadoImpuesto * NumeroDiasMes
            ElseIf mConceptos_.Item("PGR1").Cap3 <> 0 Then
                mConceptos_.Item("PGR1").Total = mConceptos_.Item("PGR1").Cap3
                mProyeccionMensual = mConceptos_.Item("PGR1").Total / mNumeroDiasTrabajadoImpuesto * NumeroDiasMes
            End If
            ' With no days the projection is forced to 0 before the tables are read, whatever the
            ' division above produced, including after a captured PGR1.
            If mNumeroDiasTrabajadoImpuesto = 0 Then mProyeccionMensual = 0

            mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mProyeccionMensual)
            mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mProyeccionMensual)
            mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mProyeccionMensual)

            'ISR 
            mLimiteInferior = mTabla113.LimiteInferior
            mCuotaFija = mTabla113.CuotaFija
            mExcedente = mTabla113.Excedente / 100
            mISR_proyec = ((mProyeccionMensual - mLimiteInferior) * mExcedente) + mCuotaFija
            ' The monthly tax is prorated back to the days in this period, so zero days give an
            ' IMP1 of 0.
            mConceptos_.Item("IMP1").Total = mISR_proyec / NumeroDiasMes * mNumeroDiasTrabajadoImpuesto

            If mConceptos_.Item("IMP1").Capturado Then
                If mConceptos_.Item("IMP1").Cap1 <> 0 Then
                    mConceptos_.Item("IMP1").Total = mConceptos_.Item("IMP1").Cap1
                ElseIf mConceptos_.Item("IMP1").Cap2 <> 0 Then
                    mConceptos_.Item("IMP1").Total = mConceptos_.Item("IMP1").Cap2
                ElseIf mConceptos_.Item("IMP1").Cap3 <> 0 Then
                    mConceptos_.Item("IMP1").Total = mConceptos_.Item("IMP1").Cap3
                End If

            End If

            'SUBSIDIO CALCULADO 
            mLimiteInferiorSubs = mTabla114.LimiteInferior
            mCuotaFijaSubs = mTabla114.CuotaFija
            mExcedenteSubs = mTabla114.Excedente / 100
            ' FactorSubcidio scales the table-114 amount. SUBN below gets the unscaled remainder,
            ' so SUBS plus SUBN equals the full prorated amount. Example: a full amount of 200
            ' with factor 0.75 gives SUBS 150 and SUBN 50.
            Dim SubsidioCalculado As Double = ((mProyeccionMensual - mLimiteInferiorSubs) * mExcedente * mExcedenteSubs + mCuotaFijaSubs) * MOD_GLOBAL.gPARAMS02.FactorSubcidio
            mConceptos_.Item("SUBS").Total = SubsidioCalculado / NumeroDiasMes * mNumeroDiasTrabajadoImpuesto

            'SUBEDIO NO ENTREGRADO 
            mConceptos_.Item("SUBN").Total = ((mProyeccionMensual - mLimiteInferiorSubs) * mExcedente * mExcedenteSubs + mCuotaFijaSubs - SubsidioCalculado) /
                NumeroDiasMes * mNumeroDiasTrabajadoImpuesto

            'CREDITO PARA EL EMPLEO

            Dim mCreditoEmpleo = mTabla115.CuotaFija
            mConceptos_.Item("CRED").Total = mCreditoEmpleo / NumeroDiasMes * mNumeroDiasTrabajadoImpuesto

            ' As with the other credit overrides, any nonzero Cap replaces CRED without checking
            ' Capturado.
            If mConceptos_.Item("CRED").Cap1 <> 0 Then
                mConceptos_.Item("CRED").Total = mConceptos_.Item("CRED").Cap1
            ElseIf mConceptos_.Item("CRED").Cap2 <> 0 Then
                mConceptos_.Item("CRED").Total = mConceptos_.Item("CRED").Cap2
            ElseIf mConceptos_.Item("CRED").Cap3 <> 0 Then
                mConceptos_.Item("CRED").Total = mConceptos_.Item("CRED").Cap3
            End If


            mIPSTRetenidoAnterior = mConceptos_.Item("IMP1").Total - (mConceptos_.Item("SUBS").Total + mConceptos_.Item("CRED").Total)

            ' Unlike the other 51 formulas, a net of exactly zero goes to the Else branch here, so
            ' both 51 and 51A end at 0.
            If mIPSTRetenidoAnterior > 0 Then
                mConceptos_.Item("51").Total = mIPSTRetenidoAnterior
                mConceptos_.Item("51A").Total = 0
            Else
                mConceptos_.Item("51").Total = 0
                mConceptos_.Item("51A").Total = mIPSTRetenidoAnterior
            End If

            ' Here a captured 51 does not zero 51A.
            If mConceptos_.Item("51").Capturado Then
                If mConceptos_.Item("51").Cap1 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap1
                ElseIf mConceptos_.Item("51").Cap2 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap2
                ElseIf mConceptos_.Item("51").Cap3 <> 0 Then
                    mConceptos_.Item("51").Total = mConceptos_.Item("51").Cap3
                End If
            End If

            ' The 51A override ignores Capturado and does not clear 51, so a nonzero Cap here can
            ' leave both 51 and 51A nonzero.
            If mConceptos_.Item("51A").Cap1 <> 0 Then
                mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap1
            ElseIf mConceptos_.Item("51A").Cap2 <> 0 Then
                mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap2
            ElseIf mConceptos_.Item("51A").Cap3 <> 0 Then
                mConceptos_.Item("51A").Total = mConceptos_.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & TRABJ.Clave.Trim() & "): " & ex.Message())
        End Try
    End Function


End Class
