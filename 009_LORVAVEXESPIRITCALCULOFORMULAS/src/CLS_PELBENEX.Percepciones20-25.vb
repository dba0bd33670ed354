' Computes the perception concepts 20 through 25 for one worker and period. Each method reads
' captured inputs (Capturado, Cap1 to Cap3) from a shared concept collection and writes Total,
' Exento and Gravado back into it. Concepts pass values to each other only through that
' collection: DVAC holds the vacation days written by 20 and 20A, concept 20's Cap1 feeds 20C and
' the proportional prima, and DNOM feeds concept 23, so the concepts that produce those values
' must run first. Concept 21 splits its amount against an exempt cap, reduced by the year's
' accumulated EX21 when annual concepts are given.
Imports System.Windows.Forms

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Calculo de Vacaciones (Formula 20)
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes concept 20 either from captured input or from the day count already held in
        ' DVAC. Captured days (Cap1) take precedence over a captured amount (Cap2), and the days
        ' are written back into DVAC so the later vacation concepts see them. A captured amount
        ' alone leaves DVAC untouched. Exento is always zero, so the whole Total ends up in
        ' Gravado and in PGR1.
        Try

            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mNumDiasPeriodo As Double
            Dim mNumDiasVaca As Double = 0
            mNumDiasPeriodo = 0
            'SI EL USUARIO CAPTURO EL IMPORTE DE VACIONES
            If mC.Item("20").Capturado Then
                'VALIDAR QUE NO SEA = 0
                If mC.Item("20").Cap1 = 0 And mC.Item("20").Cap2 = 0 Then
                    ' Capturing zero days and no amount also clears DVAC, so the later vacation
                    ' concepts find no days.
                    mC.Item("20").Total = 0
                    mC.Item("DVAC").Cap1 = 0
                    mC.Item("DVAC").Total = 0
                Else
                    'CAPTURADO DIAS VACACIONES
                    If mC.Item("20").Cap1 <> 0 Then 'dias
                        ' Example: Cap1 of 5 days at a SueldoDiario of 400 gives a Total of 2000,
                        ' and DVAC becomes 5 in both Cap1 and Total.
                        mC.Item("20").Total = mC.Item("20").Cap1 * mTRABAJ.SueldoDiario
                        mC.Item("DVAC").Cap1 = mC.Item("20").Cap1
                        mC.Item("DVAC").Total = mC.Item("20").Cap1
                    Else
                        'CAPTURADO IMPORTE
                        'VERIFICAR SI TIENE DIAS PARA PAGAR VACACIONES 
                        If mC.Item("20").Cap2 <> 0 Then
                            mC.Item("20").Total = mC.Item("20").Cap2
                        End If
                    End If
                End If
            Else
                'SI EL USUARIO NO  CAPTURO IMPORTES 
                If mC.Item("DVAC").Total > 0 Then
                    ' Without capture, the days come from DVAC.Total, which must already be filled
                    ' for this worker. With 6 days at 400 the Total is 2400. Cap1 records the days
                    ' so that p_20C and the proportional prima can reuse them.
                    mNumDiasPeriodo = mC.Item("DVAC").Total 'OBTENER LOS DIAS DEL PERIODO
                    ' Weekly (S) and other categories compute identically here: days times
                    ' SueldoDiario, with Cap2 set to 0.
                    If Mid(mPER.Categoria, 1, 1) = "S" Then
                        mC.Item("20").Total = mTRABAJ.SueldoDiario * mNumDiasPeriodo
                        mC.Item("20").Cap1 = mNumDiasPeriodo
                        mC.Item("20").Cap2 = mNumDiasVaca
                    Else
                        mNumDiasVaca = 0
                        mC.Item("20").Total = mTRABAJ.SueldoDiario * mNumDiasPeriodo
                        mC.Item("20").Cap1 = mNumDiasPeriodo
                        mC.Item("20").Cap2 = mNumDiasVaca
                    End If
                Else
                    ' With no captured input and no DVAC days, all three fields are cleared, so no
                    ' earlier value in the collection reaches PGR1.
                    mC.Item("20").Total = 0
                    mC.Item("20").Cap1 = 0
                    mC.Item("20").Cap2 = 0
                End If
            End If

            ' Runs on every path, including the cleared ones, where PGR1 grows by zero. Gravado
            ' equals Total because Exento is fixed at zero.
            mC.Item("PGR1").Total += mC.Item("20").Total
            mC.Item("20").Exento = 0
            mC.Item("20").Gravado = mC.Item("20").Total - mC.Item("20").Exento
        Catch ex As Exception
            ' Errors are shown in a message box and not rethrown, so the caller continues with
            ' whatever fields were already written before the failure.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 20A from captured days or from DVAC. A capture with nonzero Cap1 prices the
    ''' days at SueldoDiario and adds them onto DVAC.Total rather than replacing it. A capture with
    ''' Cap1 = 0 zeroes DVAC as well. Without capture, the whole DVAC.Total, as left by p_20, is
    ''' priced at SueldoDiario and copied into Cap1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            'SI EL USUARIO CAPTURO EL IMPORTE DE VACIONES
            If mC.Item("20A").Capturado Then
                'VALIDAR QUE NO SEA = 0
                If mC.Item("20A").Cap1 = 0 Then
                    mC.Item("20A").Total = 0
                    mC.Item("DVAC").Cap1 = 0
                    mC.Item("DVAC").Total = 0
                Else
                    'CAPTURADO DIAS  
                    If mC.Item("20A").Cap1 <> 0 Then 'dias
                        mC.Item("20A").Total = mC.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Example: with DVAC.Total at 5 from concept 20 and Cap1 of 3 here,
                        ' DVAC.Total becomes 8 and the 20A Total is 3 × SueldoDiario.
                        mC.Item("DVAC").Total += mC.Item("20A").Cap1
                    Else
                        mC.Item("20A").Total = 0
                        mC.Item("DVAC").Total += mC.Item("20A").Cap1
                    End If
                End If
            Else
                mC.Item("20A").Total = mTRABAJADOR.SueldoDiario * mC.Item("DVAC").Total
                mC.Item("20A").Cap1 = mC.Item("DVAC").Total
            End If

            mC.Item("PGR1").Total += mC.Item("20A").Total
            'AGREGADO 28/04/2006
            mC.Item("20A").Exento = 0
            mC.Item("20A").Gravado = mC.Item("20A").Total - mC.Item("20A").Exento

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets 20B.Total to zero first, so without a capture this concept adds nothing to PGR1. A
    ''' capture copies Cap1 directly as the amount, with no SueldoDiario factor.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            mC.Item("20B").Total = 0
            If mC.Item("20B").Capturado Then
                mC.Item("20B").Total = mC.Item("20B").Cap1
            End If
            mC.Item("PGR1").Total += mC.Item("20B").Total

            'AGREGADO 28/04/2006
            mC.Item("20B").Exento = 0
            mC.Item("20B").Gravado = mC.Item("20B").Total - mC.Item("20B").Exento
        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepto para calcular el penultimo dia
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Applies only when the period Categoria begins with S; otherwise the function exits
        ' before touching 20C or PGR1. A captured Cap1 is used as an amount. Without capture,
        ' concept 20's Cap1 is reused as the day count, so p_20 must already have run on the same
        ' collection. That count is priced at SueldoDiario and also added to SEPD.Total.
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mNumPenultimoDia As Double

            'SOLO PARA SEMANALES
            If Mid(mPER.Categoria, 1, 1) <> "S" Then
                Exit Function
            End If

            If mC.Item("20C").Capturado Then
                mC.Item("20C").Total = mC.Item("20C").Cap1
            Else
                mNumPenultimoDia = mC.Item("20").Cap1
                mC.Item("20C").Cap1 = mNumPenultimoDia
                ' Example: concept 20 with Cap1 of 6 and a SueldoDiario of 400 gives a 20C.Cap1 of
                ' 6 and a Total of 2400, and SEPD grows by 6.
                mC.Item("20C").Total = mNumPenultimoDia * mTRABAJ.SueldoDiario
                mC.Item("SEPD").Total += mNumPenultimoDia
            End If

            mC.Item("PGR1").Total += mC.Item("20C").Total
            mC.Item("20C").Exento = 0
            mC.Item("20C").Gravado = mC.Item("20C").Total - mC.Item("20C").Exento

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for concept 21. With capture, it computes the amount and the Exento/Gravado
    ''' split itself. Without capture, it hands the whole calculation to one of three variants
    ''' chosen by gPARAMS02.TipoPrimaVacacional ("P", "A" or "C"); any other value leaves concept 21
    ''' as it was. Afterwards, a nonzero Total copies Cap1 into DPVA.Total.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If mC.Item("21").Capturado Then
                ' Input priority: if Cap1 and Cap3 are both zero, the Total is zero. Cap1 with
                ' Cap2 zero uses the worker's f_pvaca percentage. Cap1 with Cap2 set uses Cap2 as
                ' the percentage. Cap1 zero with Cap3 set uses Cap3 as a fixed amount. Example:
                ' Cap1 10, SueldoDiario 400 and Cap2 25 give 10 × 400 × 0.25 = 1000.
                If mC.Item("21").Cap1 = 0 And mC.Item("21").Cap3 = 0 Then
                    mC.Item("21").Total = 0
                Else
                    If mC.Item("21").Cap1 <> 0 And mC.Item("21").Cap2 = 0 Then
                        mC.Item("21").Total = mC.Item("21").Cap1 * mTRABAJ.SueldoDiario * (mTRABAJ.f_pvaca / 100)
                    Else
                        If mC.Item("21").Cap1 <> 0 Then
                            mC.Item("21").Total = mC.Item("21").Cap1 * mTRABAJ.SueldoDiario * (mC.Item("21").Cap2 / 100)
                        Else
                            mC.Item("21").Total = mC.Item("21").Cap3
                        End If
                    End If
                End If

                'SALARIO MINIMO PARA EXENTO
                Dim mExentoEn As Double = IIf(mC.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                'PARA EXENTAR LA PRIMA VACACIONAL
                mC.Item("EX21").Total = 0
                ' The exempt cap is 15 times either UMA_Diario or SalarioMinimoDf, chosen by the
                ' concept's Exento_UMA flag; IIf evaluates both operands before choosing. EX21 is
                ' reset just above, so a zero or negative Total leaves EX21 at zero and skips the
                ' split, leaving Exento and Gravado as they were.
                If mC.Item("21").Total > 0 Then
                    ' With annual concepts, the allowance is what remains of the cap after the
                    ' year's accumulated EX21. In the first period of the year it is the full cap;
                    ' otherwise it is the cap minus AcumuladoAnual, floored at zero. Example: a
                    ' cap of 1500 with 600 already exempted leaves 900, and a Total of 1200 then
                    ' gives Exento 900 and Gravado 300, with PGR1 growing by 300.
                    If Not (mCANUALES Is Nothing) Then
                        Dim mTotalExentadoAnual As Double
                        Dim mC21ANUAL As CLS_CONCEPTO = mCANUALES.Item("EX21")
                        If mPER.IsAnioInicio Then
                            mTotalExentadoAnual = mExentoEn
                        Else


                            ' The two amounts are compared as formatted strings. When they match,
                            ' the remaining allowance is zero; otherwise the subtraction below
                            ' gives it.
                            If mExentoEn.ToString = mC21ANUAL.AcumuladoAnual.ToString Then
                                mTotalExentadoAnual = 0

                            Else

                                'RECUPERAR EL IMPORTE EXENTADO DE VACACIONES 20
                                mTotalExentadoAnual = mExentoEn - mC21ANUAL.AcumuladoAnual
                            End If
                        End If
                        If mTotalExentadoAnual < 0 Then
                            mTotalExentadoAnual = 0
                        End If
                        ' There are three cases. If the allowance covers the whole Total,
                        ' everything is Exento and nothing goes to PGR1. If the allowance is
                        ' partial, only the excess over it reaches PGR1. If there is no allowance,
                        ' the full Total is Gravado and goes to PGR1.
                        If mTotalExentadoAnual > mC.Item("21").Total Then
                            mC.Item("EX21").Total = mC.Item("21").Total
                            mC.Item("21").Exento = mC.Item("21").Total
                            mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                        ElseIf mTotalExentadoAnual > 0 Then
                            mC.Item("EX21").Total = mTotalExentadoAnual
                            mC.Item("PGR1").Total += mC.Item("21").Total - mTotalExentadoAnual
                            mC.Item("21").Exento = mTotalExentadoAnual
                            mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                        Else
                            mC.Item("EX21").Total = 0
                            mC.Item("PGR1").Total += mC.Item("21").Total
                            mC.Item("21").Exento = 0
                            mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                        End If

                    Else

                        'PARA EXENTAR LA PRIMA VACACIONAL
                        If mC.Item("21").Total > mExentoEn And mC.Item("21").Total > 0 Then '' se agrego validacion mc.item("21").Total >0
                            mC.Item("EX21").Total = mExentoEn
                            mC.Item("PGR1").Total += mC.Item("21").Total - mExentoEn
                            mC.Item("21").Total = mC.Item("21").Total
                            mC.Item("21").Exento = mExentoEn
                            mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                        Else
                            mC.Item("EX21").Total = mC.Item("21").Total
                            mC.Item("21").Exento = mC.Item("21").Total
                            mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                        End If
                    End If

                End If
            Else
                ' The variants write 21.Total, Cap1 and the EX21 split into the same collection.
                ' Variants "A" and "C" also add EX21 into EXEN.
                Select Case gPARAMS02.TipoPrimaVacacional
                    Case "P"
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJ, mPER, mC, mCANUALES)
                    Case "A"
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJ, mPER, mC, mCANUALES)
                    Case "C"
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJ, mPER, mC, mCANUALES)
                End Select
            End If

            ' Runs for captured and computed amounts alike; a zero Total leaves DPVA unchanged.
            If mC.Item("21").Total <> 0 Then
                mC.Item("DPVA").Total = mC.Item("21").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional variant: bases the prima on the vacation paid by concepts 20 and 20A, so those
    ''' must be computed first. When their combined Cap1 days are nonzero, the Total is days ×
    ''' SueldoDiario × f_pvaca percent. When the days are zero, it falls back to f_pvaca percent of
    ''' their combined Totals. Cap1, Cap2 and Cap3 record the basis used. This variant updates only
    ''' concepts 21 and EX21.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mNumDiasCap As Double
            Dim mExentoEn As Double = IIf(mC.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            mNumDiasCap = mC.Item("20").Cap1 + mC.Item("20A").Cap1
            If mNumDiasCap <> 0 Then
                ' Example: a 20.Cap1 of 6 plus a 20A.Cap1 of 4 gives 10 days, and at a
                ' SueldoDiario of 400 and f_pvaca of 25 the Total is 10 × 400 × 0.25 = 1000.
                mC.Item("21").Total = mNumDiasCap * mTRABAJ.SueldoDiario * (mTRABAJ.f_pvaca / 100)
                mC.Item("21").Cap1 = mNumDiasCap
                mC.Item("21").Cap2 = mTRABAJ.f_pvaca
                mC.Item("21").Cap3 = 0 '' agregado 31/05/2012
            Else
                ' Example: a 20.Total of 3000 with no days and an f_pvaca of 25 gives 750, with
                ' Cap3 holding the 3000 base.
                mC.Item("21").Total = (mC.Item("20").Total + mC.Item("20A").Total) * (mTRABAJ.f_pvaca / 100)
                mC.Item("21").Cap1 = 0
                mC.Item("21").Cap2 = mTRABAJ.f_pvaca
                mC.Item("21").Cap3 = mC.Item("20").Total + mC.Item("20A").Total
            End If

            'PARA EXENTAR LA PRIMA VACACIONAL
            If Not (mCANUALES Is Nothing) Then
                Dim mC21ANUAL As CLS_CONCEPTO = mCANUALES.Item("EX21")

                Dim mTotalExentadoAnual As Double
                If mPER.IsAnioInicio Then
                    mTotalExentadoAnual = mExentoEn
                Else
                    mTotalExentadoAnual = mExentoEn - mC21ANUAL.AcumuladoAnual
                End If

                If mTotalExentadoAnual < 0 Then
                    mTotalExentadoAnual = 0
                End If
                ' Exento is the smaller of Total and the remaining allowance, and Gravado is the
                ' rest.
                If mTotalExentadoAnual > mC.Item("21").Total Then
                    mC.Item("EX21").Total = mC.Item("21").Total
                    mC.Item("21").Exento = mC.Item("21").Total
                    mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                ElseIf mTotalExentadoAnual > 0 Then
                    mC.Item("EX21").Total = mTotalExentadoAnual
                    mC.Item("21").Exento = mTotalExentadoAnual
                    mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                Else
                    mC.Item("EX21").Total = 0
                    mC.Item("21").Exento = 0
                    mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                End If
            Else

                'PARA EXENTAR LA PRIMA VACACIONAL
                If mC.Item("21").Total > mExentoEn And mC.Item("21").Total > 0 Then '' se agrego validacion mc.item("21").Total >0
                    mC.Item("EX21").Total = mExentoEn
                    mC.Item("21").Exento = mExentoEn
                    mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                Else
                    mC.Item("EX21").Total = mC.Item("21").Total
                    mC.Item("21").Exento = mC.Item("21").Total
                    mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary variant: pays the prima only in a run whose window contains the worker's
    ''' anniversary. The days and percentage come from the dbTIPOSINTEGRACION row for the worker's
    ''' TipoTrabajador and years of service. When the run does not qualify, concept 21 and EX21 are
    ''' left untouched, but EX21.Total is still added into EXEN at the end.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrabaj As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mConceptoAnual As CLS_CONCEPTO
            Dim mFactores() As DataRow
            Dim mObtenerAnualidad As Double
            Dim mDiasVacaciones As Integer = 0
            Dim mPorcentajePrima As Integer = 0
            Dim mTotalExentadoAnual As Double
            Dim mExentoEn As Double = IIf(mC.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim mFechaBase As Date
            Dim mFechaTrabajador As Date
            Dim mFechaMinima As Date
            Dim mFechaMaxima As Date

            Dim mValidaPeriodo As Boolean = False

            ' FechaIngreso is used when set; a Nothing (default) date falls back to FechaAlta.
            mFechaTrabajador = IIf(mTrabaj.FechaIngreso = Nothing, mTrabaj.FechaAlta, mTrabaj.FechaIngreso)


            ' A 29 February start becomes 28 February when the period year is not a leap year,
            ' so the anniversary below is a real date.
            If Not mPER.IsBisiesto And mFechaTrabajador.Day.ToString = "29" And mFechaTrabajador.Month.ToString = "2" Then
                mFechaTrabajador = mFechaTrabajador.AddDays(-1)
            End If

            ' Builds the anniversary in the period's Ejercicio year. New Date throws for an
            ' impossible day, which the adjustment above prevents for 29 February.
            mFechaBase = New Date(mPER.Ejercicio, mFechaTrabajador.Month, mFechaTrabajador.Day)

            ' Frequency PA tests the anniversary against this period's own dates and always
            ' qualifies. IM and FM widen the window to the whole accumulation month (day 1 to
            ' Dias_Mes), but they qualify only in the month's first or last period respectively.
            ' Any other setting never pays.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                mFechaMinima = mPER.FechaInicial
                mFechaMaxima = mPER.FechaFinal
                mValidaPeriodo = True
            End If

            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                mFechaMinima = New Date(mPER.Ejercicio, mPER.MesAcumula, 1)
                mFechaMaxima = New Date(mPER.Ejercicio, mPER.MesAcumula, mPER.Dias_Mes)
                If mPER.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    mValidaPeriodo = True
                End If

                If mPER.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mValidaPeriodo = True
                End If
            End If


            ' The prima is paid only when this run matches the chosen frequency, the worker
            ' started before the window opens, and this year's anniversary falls inside the
            ' window.
            If mValidaPeriodo = True And mFechaTrabajador < mFechaMinima And mFechaMinima <= mFechaBase And mFechaMaxima >= mFechaBase Then

                ' Only a worker hired before the window reaches this point; one hired inside it
                ' has a FechaBase equal to the hire date and fails the strict test. Years of
                ' service are the days from the start date to two months before the period start,
                ' divided by 365, truncated, plus one. Example: 1758 days gives 4.82, truncated to
                ' 4, so antiguedad 5 is looked up.
                mObtenerAnualidad = DateDiff(DateInterval.Day, mFechaTrabajador,
                              mPER.FechaInicial.AddMonths(-2)) / 365
                mObtenerAnualidad = Decimal.Truncate(mObtenerAnualidad)
                mObtenerAnualidad += 1

                ' Single quotes in the type are doubled, as DataTable.Select filter syntax
                ' requires, and antiguedad is compared as a quoted literal. With no matching row
                ' the days and percentage stay zero, so the Total becomes zero.
                mFactores = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") &
                                "' AND antiguedad = '" & mObtenerAnualidad & "'")
                If mFactores.Length > 0 Then
                    ' Both table values are converted to Integer, which rounds any fractional
                    ' value.
                    mDiasVacaciones = mFactores(0).Item("dias_vacaciones")
                    mPorcentajePrima = mFactores(0).Item("porcentaje_prima")
                End If

                ' Example: 12 days at a SueldoDiario of 400 and 25 percent gives 1200.
                mC.Item("21").Total = mDiasVacaciones * mTrabaj.SueldoDiario * (mPorcentajePrima / 100)
                mC.Item("21").Cap1 = mDiasVacaciones

                ' The remaining allowance is found as in p_21_PRIMA_VACACIONAL_, including the
                ' string comparison that yields zero on a match. Exento is then the smaller of
                ' Total and the allowance.
                If Not (mCANUALES Is Nothing) Then
                    mConceptoAnual = mCANUALES.Item("EX21")
                    If mPER.IsAnioInicio Then
                        mTotalExentadoAnual = mExentoEn
                    Else
                        If mExentoEn.ToString.Trim = mConceptoAnual.AcumuladoAnual.ToString.Trim Then
                            mTotalExentadoAnual = 0
                        Else
                            mTotalExentadoAnual = mExentoEn - mConceptoAnual.AcumuladoAnual
                        End If
                    End If
                    If mTotalExentadoAnual < 0 Then
                        mTotalExentadoAnual = 0
                    End If
                    If mTotalExentadoAnual > mC.Item("21").Total Then
                        mC.Item("EX21").Total = mC.Item("21").Total
                        mC.Item("21").Exento = mC.Item("21").Total
                        mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                    ElseIf mTotalExentadoAnual > 0 Then
                        mC.Item("EX21").Total = mTotalExentadoAnual
                        mC.Item("21").Exento = mTotalExentadoAnual
                        mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                    ElseIf mTotalExentadoAnual = 0 Then
                        mC.Item("EX21").Total = 0
                        mC.Item("21").Exento = 0
                        mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                    End If
                Else

                    ' Without annual data, only the excess above the cap goes to PGR1 in this
                    ' branch.
                    If mC.Item("21").Total > mExentoEn And mC.Item("21").Total > 0 Then '' se agrego validacion mc.item("21").Total >0
                        mC.Item("EX21").Total = mExentoEn
                        mC.Item("PGR1").Total += mC.Item("21").Total - mExentoEn
                        mC.Item("21").Exento = mExentoEn
                        mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                    Else
                        mC.Item("EX21").Total = mC.Item("21").Total
                        mC.Item("21").Exento = mC.Item("21").Total
                        mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                    End If
                End If

            End If
            ' Runs whether or not the prima qualified, adding whatever EX21.Total currently holds.
            mC.Item("EXEN").Total += mC.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured variant: does not compute 21.Total. It takes the amount already present in concept
    ''' 21, splits it into Exento and Gravado, and then adds EX21 into EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mConceptoAnual As CLS_CONCEPTO
            Dim mExentoEn As Double = IIf(mC.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim mTotalExentadoAnual As Double

            ' With annual data, the remaining allowance is the cap minus AcumuladoAnual, or the
            ' full cap at the start of the year, floored at zero. When the allowance does not
            ' exceed Total, the whole allowance is exempt, so an allowance of 0 makes everything
            ' Gravado.
            If Not (mCANUALES Is Nothing) Then
                mConceptoAnual = mCANUALES.Item("EX21")
                If mPER.IsAnioInicio Then
                    mTotalExentadoAnual = mExentoEn
                Else
                    mTotalExentadoAnual = mExentoEn - mConceptoAnual.AcumuladoAnual
                End If
                If mTotalExentadoAnual < 0 Then
                    mTotalExentadoAnual = 0
                End If
                If mTotalExentadoAnual > mC.Item("21").Total Then
                    mC.Item("EX21").Total = mC.Item("21").Total
                    mC.Item("21").Exento = mC.Item("21").Total
                    mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                Else
                    mC.Item("EX21").Total = mTotalExentadoAnual
                    mC.Item("21").Exento = mTotalExentadoAnual
                    mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                End If

            Else

                ' Without annual data, Exento is the cap for a Total above it, and otherwise the
                ' whole Total.
                If mC.Item("21").Total > mExentoEn And mC.Item("21").Total > 0 Then '' se agrego validacion mc.item("21").Total >0
                    mC.Item("EX21").Total = mExentoEn
                    mC.Item("21").Exento = mExentoEn
                    mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                Else
                    mC.Item("EX21").Total = mC.Item("21").Total
                    mC.Item("21").Exento = mC.Item("21").Total
                    mC.Item("21").Gravado = mC.Item("21").Total - mC.Item("21").Exento
                End If

            End If

            mC.Item("EXEN").Total += mC.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concepto Premio por Productividad 
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first nonzero of Cap1, Cap2 and Cap3 becomes the Total, in that order. When all
        ' three are zero, the Total is left as it was rather than reset, and that value is what
        ' goes into PGR1. Exento is zero, so Gravado equals Total.
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("22").Cap1 <> 0 Then ' Estimulo por Productividad
                mC.Item("22").Total = mC.Item("22").Cap1
            Else
                If mC.Item("22").Cap2 <> 0 Then    ' Horas Extra doble
                    mC.Item("22").Total = mC.Item("22").Cap2
                Else
                    If mC.Item("22").Cap3 <> 0 Then    ' Faltas
                        mC.Item("22").Total = mC.Item("22").Cap3
                    End If
                End If
            End If

            mC.Item("PGR1").Total += mC.Item("22").Total

            mC.Item("22").Exento = 0
            mC.Item("22").Gravado = mC.Item("22").Total - mC.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepto Compensacion finiquito
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 is a direct amount and takes precedence when nonzero. Otherwise Cap2 is treated as
        ' a 30-day amount prorated by DNOM.Total, which must already be computed. With both at
        ' zero, the Total is left unchanged.
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("23").Cap1 <> 0 Then
                mC.Item("23").Total = mC.Item("23").Cap1
            Else
                If mC.Item("23").Cap2 <> 0 Then
                    ' Example: a Cap2 of 3000 with a DNOM of 15 gives 3000 / 30 × 15 = 1500.
                    mC.Item("23").Total = mC.Item("23").Cap2 / 30 * mC.Item("DNOM").Total
                End If
            End If

            mC.Item("PGR1").Total += mC.Item("23").Total

            mC.Item("23").Exento = 0
            mC.Item("23").Gravado = mC.Item("23").Total - mC.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepto Seguro de Vida
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only a captured Cap1 sets the Total; otherwise the existing 23A.Total is kept and added
        ' to PGR1 as it is.
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC.Item("23A").Capturado Then
                mC.Item("23A").Total = mC.Item("23A").Cap1
            End If

            mC.Item("PGR1").Total += mC.Item("23A").Total

            'AGREGADO 28/04/2006
            mC.Item("23A").Exento = 0
            mC.Item("23A").Gravado = mC.Item("23A").Total - mC.Item("23A").Exento
        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero choice among Cap1, Cap2 and Cap3 as concept 22, but the result
    ''' is not added to PGR1. Both Exento and Gravado are forced to zero.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("24").Cap1 <> 0 Then
                mC.Item("24").Total = mC.Item("24").Cap1
            Else
                If mC.Item("24").Cap2 <> 0 Then
                    mC.Item("24").Total = mC.Item("24").Cap2
                Else
                    If mC.Item("24").Cap3 <> 0 Then
                        mC.Item("24").Total = mC.Item("24").Cap3
                    End If
                End If
            End If

            mC.Item("24").Exento = 0
            mC.Item("24").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only on a captured concept; otherwise concept 25 is left as it is and PGR1 is
    ''' untouched. Captured days in Cap1 are priced at SueldoDiario, so 5 days at 400 give 2000;
    ''' otherwise a nonzero Cap2 is used as the amount.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mC.Item("25").Capturado Then
                If mC.Item("25").Cap1 <> 0 Then
                    'VACACIONES NO DISFRUTADAS
                    mC.Item("25").Total = mC.Item("25").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mC.Item("25").Cap2 <> 0 Then
                        mC.Item("25").Total = mC.Item("25").Cap2
                    End If
                End If

                mC.Item("PGR1").Total += mC.Item("25").Total
                'AGREGADO 28/04/2006
                mC.Item("25").Exento = 0
                mC.Item("25").Gravado = mC.Item("25").Total - mC.Item("25").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
