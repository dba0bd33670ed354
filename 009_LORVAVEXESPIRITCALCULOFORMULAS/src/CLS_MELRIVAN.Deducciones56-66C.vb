' Computes payroll deduction concepts for one worker and one period. Each function reads and
' writes entries of a concept collection keyed by code, such as "56" or "65C", and sets that
' entry's Total in place. Most functions copy a captured amount from Cap1, Cap2 or Cap3. A few
' derive the amount from worker fields, period dates and the global parameters in gPARAMS02 when
' nothing was captured. The functions share state only through the collection:
' d_66_SEGURO_VIVIENDA_ reads the "56" Total written by d_56_CreditoInfonavit, and several
' formulas read the day counts under "DVIG", "DVAC" and "DPEND", so those entries must be filled
' first. Each function catches its own exceptions, shows the message with its name in a message
' box, and returns no value, so a failed concept keeps whatever Total it already had.
Imports System.Math
Imports MITEVIO.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.Rut_treeview
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.INVERT
Imports Invert.Nomina.Empresa
Imports Invert.Nomina
Imports Invert.Nomina.Nomina.Calculo
Imports Invert.Nomina.Query

Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

#Region "Deducciones"

#Region "Infonavit"

    ''' <summary>
    ''' Sets the Infonavit credit deduction (concept "56"). A captured amount wins; otherwise the
    ''' amount depends on the worker's TipoCredito. Only mTRABAJADOR, mPERIODO and mCONCEPTOS are
    ''' read here; the annual, balance and overtime collections are accepted but not used.
    ''' </summary>
    Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim mNOM_CONCEPTO As CLS_CONCEPTO
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim SueldoBase As Double
            Dim mSueldo_Diario As Double
            ' Dias_Mes is the length of the month of the period's start date, so a period that
            ' crosses into the next month still uses the first month's day count.
            Dim Dias_Mes As Double

            'Obtengo los Dias del mes.
            Dias_Mes = System.DateTime.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month)

            mNOM_CONCEPTO = mCONCEPTOS("56")
            ' When the concept is flagged as captured, Cap1 is taken as is, even if it is zero,
            ' and no formula runs.
            If mNOM_CONCEPTO.Capturado Then
                mNOM_CONCEPTO.Total = mNOM_CONCEPTO.Cap1
            Else

                'Si tiene Tipo de Movimiento - BAJA - en INFONAVIT, no pagar bimestre
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                    ' Despite its name, mSueldo_Diario holds the "DVIG" Total, which is the day
                    ' count also used in the percentage formula below.
                    mSueldo_Diario = mCONCEPTOS("DVIG").Total
                    'Cálculo según el Tipo de Crédito
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then ' % del SBC
                        ' Percentage credit (types 1 and 4): ValorCredito percent of
                        ' SueldoIntegrado times the days in "DVIG" plus "DVAC". Example: 20 × (300
                        ' × (14 + 1)) / 100 = 900.
                        mNOM_CONCEPTO.Total = ((mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total))) / 100)
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then  '  Cuota Fija
                        ' Fixed-amount credit (type 2): the amount is prorated per day of the
                        ' month, then multiplied by the "DVIG" days. Example: 3000 / 30 × 15 =
                        ' 1500. A TipoCredito outside 1 to 4 matches no branch and leaves Total
                        ' unchanged.
                        mNOM_CONCEPTO.Total = (mTRABAJADOR.ValorCredito / Dias_Mes) * mSueldo_Diario
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then  ' Veces el Salario Min Gral
                        ' The base is UMA_Diario only when Aplica_Uma equals "SI"; any other
                        ' value, including different spacing, falls back to SalarioMinimoDf. IIf
                        ' evaluates both arguments before choosing.
                        SueldoBase = IIf(mTRABAJADOR.Aplica_Uma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Multiple-of-wage credit (type 3): base times ValorCredito, divided by
                        ' the month's days, times a fixed 7 rather than the period's day count.
                        ' Example: 100 × 30 / 30 × 7 = 700.
                        mNOM_CONCEPTO.Total = ((SueldoBase * mTRABAJADOR.ValorCredito) / Dias_Mes) * 7
                    End If
                Else
                    ' A Tipo_mov_infonavit of 1 forces a zero deduction even if a credit type and
                    ' value are set.
                    mNOM_CONCEPTO.Total = 0
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3, checked in that order. When all three are
    ''' zero, Total is left untouched rather than reset. The Capturado flag is not consulted.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                '### Capturado
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Fonacot"

    ''' <summary>
    ''' Unlike the plain first-non-zero pattern, a concept flagged as captured takes Cap1 even when
    ''' Cap1 is zero, so Cap2 and Cap3 are only reached when the flag is off and Cap1 is zero.
    ''' </summary>
    Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CONCEPTO = EVENTUAL
        Try

            With mCONCEPTOS
                '### Capturado
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf .Item("57").Cap2 <> 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf .Item("57").Cap3 <> 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Sindicales"
    ''' <summary>
    ''' A captured union fee uses Cap1, with zero when Cap1 is zero. Uncaptured, only workers whose
    ''' trimmed TipoTrabajador is "SA" or "SB" get CuotaSindicalMonto; other types keep their
    ''' existing Total.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("58").Capturado = True Then
                If mCONCEPTOS("58").Cap1 <> 0 Then mCONCEPTOS("58").Total = mCONCEPTOS("58").Cap1 Else mCONCEPTOS("58").Total = 0
            Else
                ' If TipoTrabajador is Nothing, Trim raises an exception, which lands in the catch
                ' below and shows a message.
                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                    mCONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Charges the union enrolment fee once, around a worker's entry. It is captured like "58";
    ''' otherwise it applies only to "SA"/"SB" workers whose last movement is "A".
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("58A").Capturado = True Then
                If mCONCEPTOS("58A").Cap1 <> 0 Then mCONCEPTOS("58A").Total = mCONCEPTOS("58A").Cap1 Else mCONCEPTOS("58A").Total = 0
            Else
                ' The inner AndAlso guards ToUpper against a missing movement, but the outer And
                ' evaluates every part. The fee applies when the movement date falls inclusively
                ' between FechaInicial and FechaFinal, or when "DPEND" shows pending days, for
                ' example a late entry picked up in a later period.
                If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal)) Or mCONCEPTOS("DPEND").Total > 0) Then
                    mCONCEPTOS("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Meal deduction. It applies only when the daily salary exceeds 2.4 times SalarioMinimoDf and
    ''' the DescuentoComedor parameter is on. Example: with a minimum of 200, the threshold is 480.
    ''' A salary of 500 with 14 "DVIG" and 1 "DPEND" days gives 200 × 0.2 × 15 = 600.
    ''' </summary>
    Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDias As Integer
            Dim SalarioMinDF As Double = gPARAMS02.SalarioMinimoDf
            Dim mValor As Double = SalarioMinDF * 2 * 1.2

            With mCONCEPTOS
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    If mTRABAJADOR.SueldoDiario > mValor AndAlso gPARAMS02.DescuentoComedor Then
                        ' CInt rounds the day sum to the nearest integer, with ties going to the
                        ' even number, so 14.5 days become 14.
                        mDias = CInt(.Item("DVIG").Total + .Item("DPEND").Total)
                        .Item("59").Total = (SalarioMinDF * 0.2) * mDias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the first-non-zero Cap1/Cap2/Cap3 rule, leaving Total untouched when all three are
    ''' zero.
    ''' </summary>
    Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '### Capturado
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule as "60A", applied to "60B".
    ''' </summary>
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '### Capturado
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-non-zero capture rule, applied to "61".
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' "CONCEPTO" 61
            With mCONCEPTOS
                '### Capturado
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only Cap1 counts here: it becomes Total, or Total is reset to zero. The Capturado flag,
    ''' Cap2, Cap3 and the balance collection are not read.
    ''' </summary>
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            If mCONCEPTOS("62").Cap1 <> 0 Then
                mCONCEPTOS("62").Total = mCONCEPTOS("62").Cap1
            Else
                mCONCEPTOS("62").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only on a captured concept, setting Cap1 or zero. When not captured, Total keeps
    ''' whatever value it had before the call.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function

#Region "Otras Deducciones Telvevan"
    ''' <summary>
    ''' Housing deduction. A captured value sets Cap1 or zero. Otherwise, workers with a non-blank
    ''' Referencia pay 20% of SalarioMinimoDf per period day; for example 200 × 0.2 × 15 = 300 × ...
    ''' no, 40 × 15 = 600. A blank Referencia leaves Total unchanged, and a Referencia of Nothing
    ''' raises in Trim and goes to the catch.
    ''' </summary>
    Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '"Código" "Descripcion" "Tipo" "Sucursal"           "CompAgrup" "Referencia" "Formula" "Capturado" "GVale"
        ' "65"    "HABITACION"  "D"      "FORANEA, PLANIFICADA"    "SI"      "N"          "0"      "NO"      "N"

        Try
            With mCONCEPTOS
                '### Capturado
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    Dim mSalario As Double = gPARAMS02.SalarioMinimoDf
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        .Item("65").Total = (mSalario * 0.2) * mPERIODO.Dias
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-only concept, like "64A": Cap1 or zero when captured, untouched otherwise.
    ''' </summary>
    Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            With mCONCEPTOS
                '### Capturado
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First non-zero of Cap1, Cap2 and Cap3. The Capturado flag is ignored, and Total is left
    ''' untouched when all three are zero.
    ''' </summary>
    Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                '### Capturado
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a number of days, valued at the worker's SueldoDiario (for example 3 × 400 = 1200).
    ''' Cap2 and Cap3 are amounts copied as they are. The first non-zero one wins.
    ''' </summary>
    Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                 ByVal mPERIODO As CLS_PERIODO,
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                '##Capturado
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-non-zero capture rule for "65D"; all zeros leave Total as it was.
    ''' </summary>
    Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                '##Capturado
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-non-zero capture rule for "65E"; all zeros leave Total as it was.
    ''' </summary>
    Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '##Capturado
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-non-zero capture rule for "65F"; all zeros leave Total as it was.
    ''' </summary>
    Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                '##Capturado
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-non-zero capture rule for "65G"; all zeros leave Total as it was.
    ''' </summary>
    Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '##Capturado
                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-non-zero capture rule for "65H"; all zeros leave Total as it was.
    ''' </summary>
    Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '##Capturado
                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only, like "65A": Cap1 or zero when Capturado is set. The balance collection is
    ''' accepted but not read.
    ''' </summary>
    Function d_65I_CxC_HERRAMIENTAS_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                '### Capturado
                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only, like "65I": Cap1 or zero when Capturado is set, untouched otherwise.
    ''' </summary>
    Function d_65J_CxC_TURIBONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                '### Capturado
                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Otras Deducciones"

    ''' <summary>
    ''' Housing insurance applies only while concept "56" has a non-zero Total, so
    ''' d_56_CreditoInfonavit must run first on the same collection. It is charged once per
    ''' two-month block, by filling up to the PolizaSeguroInfonavit amount.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Seguro de la Vivienda 

        '"Código" "Descripcion"       "Tipo" "Sucursal"                "CompAgrup" "Referencia" "Formula" "Capturado" "GVale"
        ' "66"    "SEGURO_VIVIENDA"     "D"      "FORANEA, PLANIFICADA"      "NO"      "N"          "0"      "NO"      "N"

        Try
            'Aplica: a) Se manejan por bimestres
            Dim mPERIODOFIN As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                ' A zero Infonavit deduction, including one forced by Tipo_mov_infonavit = 1, also
                ' zeroes this insurance.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            ' Reached only when all three captures are zero, so a captured concept
                            ' with no amounts ends at zero.
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        ' The first period of a two-month block always charges the full policy
                        ' amount, without looking at the accumulated total.
                        If mPERIODOFIN.IsBimestreInicio Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            ' Later periods charge only what the bimestral accumulation in the
                            ' annual collection still lacks. Example: a policy of 15.00 with 10.00
                            ' accumulated charges 5.00. An accumulation of 15.00 or more charges
                            ' 0, and none at all charges the full 15.00.
                            If mANUALES("66").AcumuladoBimestral = 0 Then
                                mCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit
                            Else
                                If mANUALES("66").AcumuladoBimestral >= gPARAMS02.PolizaSeguroInfonavit Then
                                    mCONCEPTOS("66").Total = 0
                                Else
                                    mCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit - (mANUALES("66").AcumuladoBimestral)
                                End If
                            End If
                        End If

                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-non-zero capture rule for "66A"; all zeros leave Total as it was.
    ''' </summary>
    Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Capturado

                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-non-zero capture rule for "66B"; all zeros leave Total as it was.
    ''' </summary>
    Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'Capturado

                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' First-non-zero capture rule for "66C", without consulting the Capturado flag; all zeros
    ''' leave Total as it was.
    ''' </summary>
    Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
