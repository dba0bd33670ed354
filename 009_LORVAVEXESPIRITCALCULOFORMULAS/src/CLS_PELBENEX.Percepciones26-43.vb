' Computes the period amounts for a run of payroll perception concepts. Each function looks up its
' concept by code in the shared concept collection, takes the amount from the captured fields
' Cap1..Cap3 or derives it from day counters and the global parameters in gPARAMS02, and then
' writes Total, Exento and Gravado. Many functions also add an amount into a shared accumulator
' item (PGR1, PGR2, PGR3 or PSGR) with +=. Calling one of those functions twice in a single
' calculation therefore adds its amount twice. The exempt caps for 30 and 42 subtract what
' mANUALES has already accumulated as exempt and store the exempt part in a companion EX item.
' Each function catches its own exception and shows it in a message box, so the caller carries on
' with whatever fields were already written.
Imports System.Data.SqlClient

Imports LORVAVEX.ESPIRIT.CLASES
Imports LORVAVEX.ESPIRIT.LOGIC
Imports LORVAVEX.ESPIRIT.MOD_GUI
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VALIDACIONES

Imports LORVAVEX.ESPIRIT.CLS_PELBENEX.TABLAS_GENERALES
Imports LORVAVEX.ESPIRIT.INVERT

Partial Public Class CLS_PELBENEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is captured, Total is taken straight from Cap1; otherwise the Total already
    ''' in the item is kept. The whole Total is marked exempt and none of it is taxable. No
    ''' accumulator is touched, so the amount never reaches PGR1, PGR2 or PGR3.
    ''' </summary>
    Public Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If .Item("26").Capturado Then
                    .Item("26").Total = .Item("26").Cap1
                End If
                .Item("26").Exento = .Item("26").Total
                .Item("26").Gravado = 0

            End With

        Catch ex As Exception
            ' The exception is swallowed after the message. Fields written before the failure stay
            ' as they are, and the caller gets no signal.
            MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Unlike concept 26, Total is reset to 0 first, so an uncaptured concept ends at zero instead
    ''' of keeping a value left over from an earlier pass. Whatever remains is fully exempt.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                .Item("27").Total = 0
                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If
                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' Capturado is not checked. The first nonzero of Cap1, Cap2 and Cap3 becomes Total; for
    ''' example Cap1=0, Cap2=150 and Cap3=90 gives 150. If all three are zero, the earlier Total
    ''' stays.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                ' Both Exento and Gravado are zero, so the Total is counted as neither exempt nor
                ' taxable, and no accumulator receives it.
                .Item("28").Exento = 0
                .Item("28").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)

        End Try


    End Function

    ' REV 2.10.0.0 Concepto  29
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Uses the same Cap1, Cap2, Cap3 precedence as concept 28, without checking Capturado, but
        ' the whole amount is taxable and is also added to PGR1.
        Try
            ' TODOS LOS CONCEPTOS DENTRO DE ESTA FUNCION SON GRAVADOS
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                ' SE REQUIERE CAMBIO DerLey TERCER ENVIO 07/04/2020
                .Item("PGR1").Total += .Item("29").Total

                ' PGR1 has already received the full Total. With Exento fixed at 0, Gravado equals
                ' Total; for example a Total of 500 gives 500 taxable.
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)

        End Try


    End Function

    '' REV 2.10.0.0 Concepto 29A

    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Cap1 replaces Total only when the concept is captured; otherwise the existing Total is
        ' kept. Either way that Total is added to PGR1 and is fully taxable.
        Try
            ' TODOS LOS CONCEPTOS DENTRO DE ESTA FUNCION SON GRAVADOS
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If

                ' SE REQUIERE CAMBIO DerLey TERCER ENVIO 07/04/2020
                .Item("PGR1").Total += .Item("29A").Total

                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)

        End Try


    End Function


    ' REV 2.10.0.0 Concepto  30

    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Total is found in one of two ways. A captured item uses Cap2 as a direct amount when it
        ' is nonzero, otherwise Cap1 days times SueldoDiario. An uncaptured item always uses Cap1
        ' times SueldoDiario. For example Cap1=15 and SueldoDiario=400 give 6000.
        Try

            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                ElseIf mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap1 = 0 Then
                    mCONCEPTOS.Item("30").Total = 0
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If

            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exempt ceiling is 30 days of UMA_Diario when Exento_UMA is set, or of
            ' SalarioMinimoDf otherwise; for example 100 gives 3000.
            Dim lnEXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The ceiling is compared with the annual exempt already accumulated in EX30 by their
            ' string forms, and equal forms leave nothing exempt. Otherwise the accumulated amount
            ' is subtracted; for example 3000 − 1000 leaves 2000 still exempt this year.
            If CStr(lnEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                lnEXENTO = 0
            Else
                lnEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' A ceiling already exceeded by the accumulated amount would go negative, so it is
            ' floored at 0.
            lnEXENTO = IIf(lnEXENTO <= 0, 0, lnEXENTO)


            ' Only the part above the remaining ceiling is taxable. With Total 6000 and 2000 left,
            ' EX30 and Exento get 2000, Gravado gets 4000, and PGR2 grows by 4000.
            If mCONCEPTOS.Item("30").Total > lnEXENTO Then
                mCONCEPTOS.Item("EX30").Total = lnEXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = lnEXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Here the Total fits under the ceiling, so all of it is exempt. The PGR2 increase
                ' works out to 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)

        End Try

    End Function

    ' REV 2.10.0.0 Concepto PTUP

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured item takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all three are
        ' zero. An uncaptured item keeps its current Total.
        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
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

                ' The exempt ceiling is 15 days of UMA_Diario or SalarioMinimoDf. Unlike concept
                ' 30, nothing accumulated earlier is subtracted, so the full ceiling applies on
                ' each call.
                Dim lnEXENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' For example, SalarioMinimoDf 200 gives a ceiling of 3000. A Total of 5000 puts
                ' 3000 in EX31 and Exento, 2000 in Gravado, and adds 2000 to PGR3.
                If .Item("31").Total > lnEXENTO Then
                    .Item("EX31").Total = lnEXENTO
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = lnEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured item takes Cap3 as a direct amount, or else Cap1 times Cap2; for example 10 × 250
    ''' = 2500. An uncaptured item keeps its Total. The whole amount is taxable and goes to PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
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

    ''' <summary>
    ''' This writes the same "31A" item as p_31A_COMPENSACION_PTU_ but takes Cap1 and adds to PGR1
    ''' instead of PGR2. Which of the two functions runs therefore decides which accumulator
    ''' receives the 31A Total.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                ' SE REQUIERE CAMBIO DerLey TERCER ENVIO 07/04/2020
                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' A captured item takes Cap1, then Cap2, or 0 if both are zero; Cap3 is ignored. An uncaptured
    ''' item keeps its Total, which is still added to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                ' SE REQUIERE CAMBIO DerLey TERCER ENVIO 07/04/2020
                .Item("PGR2").Total += .Item("32B").Total

                ' Exento is 0, so the retirement amount already added to PGR2 is fully taxable as
                ' well.
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 replaces Total only when the item is captured. The resulting Total goes into PGR1 and
    ''' is fully taxable.
    ''' </summary>
    Public Function p_35_PROPINAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If mCONCEPTOS.Item("35").Capturado Then
                    mCONCEPTOS.Item("35").Total = mCONCEPTOS.Item("35").Cap1
                End If
                ' SE REQUIERE CAMBIO DerLey TERCER ENVIO 07/04/2020
                .Item("PGR1").Total += .Item("35").Total
                mCONCEPTOS.Item("35").Exento = 0
                mCONCEPTOS.Item("35").Gravado = mCONCEPTOS.Item("35").Total - mCONCEPTOS.Item("35").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_35_PROPINAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured item uses the first nonzero of Cap1..Cap3. Otherwise the premium is built from
    ''' counted days, the worker's daily salary and a rate chosen by worker category.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lnUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("40")
                Dim lnDatoCapt As Double
                Dim lnMontoDiario As Double
                Dim lnPrecio As Double
                Dim lnDias As Double = mPERIODO.Dias
                ' A category factor of "C" after trimming selects the PremioPuntualidadCp rate;
                ' every other value selects PremioPuntualidadSp.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    lnPrecio = gPARAMS02.PremioPuntualidadCp
                Else
                    lnPrecio = gPARAMS02.PremioPuntualidadSp
                End If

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
                    ' Sums the day counters for the period: DVIG, DVAC, DIASC, DIASZ and SEPD.
                    lnDatoCapt = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total

                    ' Only the summed counters are capped at the period's days; DPEND is added
                    ' after the cap and can push the count past it. For example, a 7-day period
                    ' with a sum of 8 and DPEND 1 gives 7 + 1 = 8.
                    lnDatoCapt = IIf(lnDatoCapt > lnDias, lnDias, lnDatoCapt)
                    lnDatoCapt += mCONCEPTOS.Item("DPEND").Total
                    ' A negative DPEND can drive the count below zero, so it is floored at 0.
                    lnDatoCapt = IIf(lnDatoCapt < 0, 0, lnDatoCapt)
                    ' The computed day count is stored in Cap3. This overwrites any value there,
                    ' but the captured branch is not taken while Capturado is false.
                    .Cap3 = lnDatoCapt
                    ' For example 8 days × SueldoDiario 300 = 2400; times a rate of 0.1 this gives
                    ' a Total of 240.
                    lnMontoDiario = mTRABAJADOR.SueldoDiario * lnDatoCapt
                    .Total = lnMontoDiario * lnPrecio

                    ' Si tiene faltas pierde la percepcion 
                    If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total > 0 Then
                        ' Any DIASF or DIASS days cancel the whole premium. This check runs only
                        ' on the computed path, so a captured amount is kept even when such days
                        ' exist.
                        .Total = 0
                    End If
                End If

                ' The premium is always fully taxable, and it is not added to any accumulator.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)

        End Try
    End Function

    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Cap1 replaces Total only when the item is captured. The Total then goes into PGR1 and is
        ' fully taxable.
        Try
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If mCONCEPTOS.Item("40A").Capturado Then
                    mCONCEPTOS.Item("40A").Total = mCONCEPTOS.Item("40A").Cap1
                End If
                ' SE REQUIERE CAMBIO DerLey TERCER ENVIO 07/04/2020
                .Item("PGR1").Total += .Item("40A").Total
                mCONCEPTOS.Item("40A").Exento = 0
                mCONCEPTOS.Item("40A").Gravado = mCONCEPTOS.Item("40A").Total - mCONCEPTOS.Item("40A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try
    End Function

    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' lnUMA is the daily base for the computed premium: UMA_Diario when AplicaUma is "SI",
        ' otherwise SalarioMinimoDf.
        Try
            Dim lnUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim lnMontoDiario As Double
            Dim lnPrecio As Double
            With mCONCEPTOS.Item("41")
                Dim lnDatoCapt As Double
                Dim lnDias As Double = mPERIODO.Dias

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
                    ' Days are counted the same way as for concept 40: the five counters capped at
                    ' the period's days, plus DPEND, floored at 0.
                    lnDatoCapt = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                    lnDatoCapt = IIf(lnDatoCapt > lnDias, lnDias, lnDatoCapt)
                    lnDatoCapt += mCONCEPTOS.Item("DPEND").Total
                    lnDatoCapt = IIf(lnDatoCapt < 0, 0, lnDatoCapt)
                    ' Unlike concept 40, the base here is lnUMA rather than the worker's salary.
                    ' For example UMA 100 × 7 days = 700, which is then multiplied by the category
                    ' rate. There is also no cancellation for absence days.
                    lnMontoDiario = lnUMA * lnDatoCapt
                    .Cap3 = lnDatoCapt
                    ' A trimmed category factor of "C" selects PremioAsistenciaCp; every other
                    ' value selects PremioAsistenciaSp.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = lnMontoDiario * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = lnMontoDiario * gPARAMS02.PremioAsistenciaSp
                    End If
                End If

                ' The attendance premium is always fully taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)

        End Try
    End Function

    ' REV 2.10.0.0 Concepto
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                         ByVal MOD_CALCULO As String)
        ' The savings-fund contribution gets two limits. MaxExento_UMA caps the computed amount
        ' itself. MaxExento caps the exempt part and is reduced by what EX42 has already
        ' accumulated this month.
        Dim lnDatoCapt As Double, lnDiasAux As Double = 0, lnAusencias As Double = 0
        Try
            With mPERIODO
                Dim oTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim oCPTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim lnUMA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim lnEXENTO_UMA As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim lnDatoCalc As Double
                Dim MaxExento_UMA, MaxExento, MontoDiario, lnPrecio As Double

                ' lnUMA × 30.4166 × 10 × 0.13, halved. With a base of 100: 100 × 30.4166 × 10 ×
                ' 0.13 = 3954.158, and half of that is 1977.079.
                MaxExento_UMA = lnUMA * 30.4166 * 10 * 0.13
                MaxExento_UMA = MaxExento_UMA / 2

                ' The exempt base here follows Exento_UMA rather than AplicaUma, and it uses 30
                ' days: 100 × 30 × 10 × 0.13 = 3900. An accumulated 3000 leaves 900, and the
                ' result is floored at 0.
                MaxExento = lnEXENTO_UMA * 30 * 10 * 0.13
                MaxExento -= oANUAL.Item("EX42").AcumuladoMensual
                MaxExento = IIf(MaxExento <= 0, 0, MaxExento)

                Dim lnDias As Double = .Dias

                ' A captured item uses Cap1 as the amount. If Cap1 is zero the amount is 0, even
                ' when Cap2 or Cap3 hold values.
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        MontoDiario = mCONCEPTOS.Item("42").Total
                    Else
                        MontoDiario = 0
                        mCONCEPTOS.Item("42").Total = MontoDiario
                    End If

                    ' In a calculation of kind "F" where the item is not flagged IsFiniquito, the
                    ' captured values are wiped. Capturado is also cleared, so any later pass
                    ' takes the computed branch.
                    If MOD_CALCULO = "F" And (Not mCONCEPTOS.Item("42").IsFiniquito) Then
                        MontoDiario = 0
                        mCONCEPTOS.Item("42").Cap1 = MontoDiario
                        mCONCEPTOS.Item("42").Cap2 = MontoDiario
                        mCONCEPTOS.Item("42").Cap3 = MontoDiario
                        mCONCEPTOS.Item("42").Total = MontoDiario
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    ' The exempt part is the smaller of the amount and the remaining MaxExento.
                    If MontoDiario > MaxExento Then
                        oCPTO.Item("42").Exento = MaxExento
                    Else
                        oCPTO.Item("42").Exento = MontoDiario
                    End If
                Else
                    lnDatoCapt = oCPTO.Item("DVIG").Total + oCPTO.Item("DVAC").Total + oCPTO.Item("SEPD").Total + oCPTO.Item("DFXV").Total

                    ' Paid days are DNOM plus vacation, DIASC, DPEND, DDESC and SEPD, minus DAUS
                    ' absences, floored at 0. This replaces the sum assigned just above.
                    lnDiasAux = oCPTO.Item("DVAC").Total + oCPTO.Item("DIASC").Total + oCPTO.Item("DPEND").Total + oCPTO.Item("DDESC").Total + oCPTO.Item("SEPD").Total   ' Incapacidades, Dias trabajados
                    lnAusencias = oCPTO.Item("DAUS").Total
                    lnDatoCapt = oCPTO.Item("DNOM").Total + lnDiasAux - lnAusencias
                    If lnDatoCapt <= 0 Then lnDatoCapt = 0

                    ' Only the first character of the trimmed worker type is checked. "S" selects
                    ' FondoAhorroSp; any other value selects FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        lnPrecio = gPARAMS02.FondoAhorroSp
                    Else
                        lnPrecio = gPARAMS02.FondoAhorroCp
                    End If

                    ' The concept 14 Total is added to the salary part before the rate is applied.
                    ' For example (400 × 15 + 0) × 0.13 = 780.
                    MontoDiario = (oTRAB.SueldoDiario * lnDatoCapt + oCPTO.Item("14").Total) * lnPrecio
                    ' TERCER condicion
                    oCPTO.Item("42").Cap1 = lnDatoCapt
                    oCPTO.Item("42").Total = MontoDiario

                    ' The same wipe for "F" calculations of items not flagged IsFiniquito runs
                    ' here, before the caps are applied.
                    If MOD_CALCULO = "F" And (Not mCONCEPTOS.Item("42").IsFiniquito) Then
                        MontoDiario = 0
                        mCONCEPTOS.Item("42").Cap1 = MontoDiario
                        mCONCEPTOS.Item("42").Cap2 = MontoDiario
                        mCONCEPTOS.Item("42").Cap3 = MontoDiario
                        mCONCEPTOS.Item("42").Total = MontoDiario
                        mCONCEPTOS.Item("42").Capturado = False
                    End If

                    ' The computed amount is limited to MaxExento_UMA. The example's 780 is below
                    ' 1977.079 and stays 780.
                    If MontoDiario > MaxExento_UMA Then
                        MontoDiario = MaxExento_UMA
                    End If

                    ' The exempt part is the smaller of the amount and the remaining MaxExento. In
                    ' the example, 780 against 900 gives 780 fully exempt.
                    If MontoDiario > MaxExento Then
                        oCPTO.Item("42").Exento = MaxExento
                    Else
                        oCPTO.Item("42").Exento = MontoDiario
                    End If

                End If
                ' Total is overwritten with MontoDiario. On the computed path this is the capped
                ' amount, not the uncapped value stored above.
                oCPTO.Item("42").Total = MontoDiario
                oCPTO.Item("EX42").Total = oCPTO.Item("42").Exento
                ' Only the portion above the exempt part goes into PSGR. In the example that is
                ' 780 − 780 = 0.
                oCPTO.Item("PSGR").Total += oCPTO.Item("42").Total - oCPTO.Item("EX42").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)

        End Try
    End Function

    ' REV 1.11.0.0 Concepto 42A
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured item takes the first nonzero of Cap1..Cap3, or 0. An uncaptured item keeps
        ' its Total. Exento and Gravado are then both zero, and no accumulator is touched.
        Try
            With mCONCEPTOS.Item("42A")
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

    ' REV 2.10.0.0 Concepto  43
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capturado is not checked. The first nonzero of Cap1..Cap3 becomes Total, and if all are
        ' zero the previous Total stays.
        Try
            ' TODOS LOS CONCEPTOS DENTRO DE ESTA FUNCION SON GRAVADOS
            Dim lcCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With lcCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                ' SE REQUIERE CAMBIO DerLey TERCER ENVIO 07/04/2020
                ' 20230506 Se corrige la obligatoriedad que se manifiesta al re-calcular
                .Item("PGR1").Total += .Item("43").Total

                ' The Total has already been added to PGR1, and it is fully taxable here too.
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)

        End Try


    End Function


End Class
