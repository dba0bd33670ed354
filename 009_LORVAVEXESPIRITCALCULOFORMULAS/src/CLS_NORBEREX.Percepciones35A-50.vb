Imports Osadas.Bases
Imports MinetraLogic
Imports Procnasa_Layer_Data
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Calculos_INVERT.CLS_NOMINA_CALCULOS
Imports Calculos_INVERT

Partial Public Class CLS_NORBEREX : Implements I_FORMULARIO

    ''' <summary>
    ''' Nothing is returned. Results are written into item 35A of mCONCEPTOS.
    ''' </summary>
    Public Function p_35A_CompensacionesAnterior(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("35A")

                ' Clave	= 35A
                ' Grupo	= PE
                ' Clasificación	= GR
                ' Tipo	= TE
                ' Nombre	= COMPENSACIÓN POR CENSO
                ' Abreviatura	= COMP.
                ' NivelDeAplicacion	= AN
                ' UsoConceptos	= 
                ' TotalConcepto	= 35A
                ' GeneradoPor	= 
                ' CardinalDeAplicacion	= 0
                ' SumaCardinalDeAplicacion	= 
                ' UsoSalarios	= 
                ' ImssImss	= NO
                ' ImssRetiro	= NO
                ' ImssCesantesVejez	= NO
                ' ImssInfonavit	= NO
                ' ImssCuotaFija	= NO
                ' ImssExcedente	= NO
                ' ImssPatronalPreventivo	= NO
                ' ImssPatronalRiesgo	= NO
                ' ImssTiempoExtra	= NO
                ' ImssReparto	= NO
                ' ImssPrestaciones	= NO
                ' ImssInvalidez	= NO
                ' FondoDeAhorro	= NO
                ' AfectaISN	= NO
                ' Comentarios	= Pago Aguinaldo Pro Rata Empleados
                ' Capturado	= 1
                ' AplicaRetencion	= 0
                ' RedondeoResultado	= 0

                If .Capturado Then
                    ' The first nonzero capture among Cap1, Cap2 and Cap3 wins, and all three at 0
                    ' gives 0. When not captured, Total is left as it was.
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

                ' This item is always fully taxable.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            ' Errors are shown and then swallowed, so the item keeps whatever was set before the
            ' failure and the payroll run carries on.
            System.Windows.Forms.MessageBox.Show("p_35A_CompensacionesAnterior : " & ex.Message)
        End Try
    End Function

    Public Function p_36_BonoDesempeño(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("36")

                ' Clave	= 36
                ' Grupo	= PE
                ' Clasificación	= GR
                ' Tipo	= TE
                ' Nombre	= BONO POR DESEMPEÑO
                ' Abreviatura	= BON. DES.
                ' NivelDeAplicacion	= AN
                ' UsoConceptos	= 
                ' TotalConcepto	= 36
                ' GeneradoPor	= 
                ' CardinalDeAplicacion	= 0
                ' SumaCardinalDeAplicacion	= 
                ' UsoSalarios	= 
                ' ImssImss	= NO
                ' ImssRetiro	= NO
                ' ImssCesantesVejez	= NO
                ' ImssInfonavit	= NO
                ' ImssCuotaFija	= NO
                ' ImssExcedente	= NO
                ' ImssPatronalPreventivo	= NO
                ' ImssPatronalRiesgo	= NO
                ' ImssTiempoExtra	= NO
                ' ImssReparto	= NO
                ' ImssPrestaciones	= NO
                ' ImssInvalidez	= NO
                ' FondoDeAhorro	= NO
                ' AfectaISN	= NO
                ' Comentarios	= Pago Aguinaldo Pro Rata Sup y Empleados
                ' Capturado	= 1
                ' AplicaRetencion	= 0
                ' RedondeoResultado	= 0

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
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_36_BonoDesempeño : " & ex.Message)
        End Try
    End Function

    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim DIAS_AUSENTISMO As Double = .Item("DAUS").Total
                Dim DIAS_INCAPACIDAD As Double = .Item("DIPE").Total

                ' Clave	= 40
                ' Grupo	= DE
                ' Clasificación	= GR
                ' Tipo	= TE
                ' Nombre	= PREMIO DE PUNTUALIDAD
                ' Abreviatura	= PREMIO PUNT.
                ' NivelDeAplicacion	= AN
                ' UsoConceptos	= 
                ' TotalConcepto	= 40
                ' GeneradoPor	= 
                ' CardinalDeAplicacion	= 0
                ' SumaCardinalDeAplicacion	= 
                ' UsoSalarios	= 
                ' ImssImss	= SI
                ' ImssRetiro	= NO
                ' ImssCesantesVejez	= NO
                ' ImssInfonavit	= NO
                ' ImssCuotaFija	= NO
                ' ImssExcedente	= NO
                ' ImssPatronalPreventivo	= SI
                ' ImssPatronalRiesgo	= SI
                ' ImssTiempoExtra	= SI
                ' ImssReparto	= NO
                ' ImssPrestaciones	= NO
                ' ImssInvalidez	= NO
                ' FondoDeAhorro	= NO
                ' AfectaISN	= SI
                ' Capturado	= 1
                ' AplicaRetencion	= 0
                ' RedondeoResultado	= 0

                If .Item("40").Capturado Then
                    ' When captured, the first nonzero Cap wins. If all are 0, Total keeps its
                    ' value from entry instead of being set to 0.
                    If .Item("40").Cap1 <> 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    End If
                Else
                    Dim UMA_DF As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim TOTAL_PERCEPCIONES As Double

                    ' Types SA and SB use the Sc and Sp parameters and every other type uses Cc
                    ' and Cp. A fixed amount wins over the percentage. If both are 0, Total is
                    ' left as it was.
                    If (TRAB.TipoTrabajador.Trim = "SA") Or (TRAB.TipoTrabajador.Trim = "SB") Then
                        If gPARAMS02.PremioPuntualidadSc <> 0 Then
                            .Item("40").Total = gPARAMS02.PremioPuntualidadSc
                        ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                            ' Sums items computed by other formulas, so 01, 02B, 02C, 02D, 05, 06,
                            ' 06A, 06B and 20 must be calculated before this one. For example, a
                            ' sum of 5000 at 0.1 gives 500.
                            TOTAL_PERCEPCIONES = (.Item("01").Total + .Item("02B").Total + .Item("02C").Total + .Item("02D").Total + .Item("05").Total + .Item("06").Total + .Item("06A").Total + .Item("06B").Total + .Item("20").Total)
                            .Item("40").Total = (TOTAL_PERCEPCIONES) * gPARAMS02.PremioPuntualidadSp
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadCc <> 0 Then
                            .Item("40").Total = gPARAMS02.PremioPuntualidadCc
                        ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                            TOTAL_PERCEPCIONES = (.Item("01").Total + .Item("02B").Total + .Item("02C").Total + .Item("02D").Total + .Item("05").Total + .Item("06").Total + .Item("06A").Total + .Item("06B").Total + .Item("20").Total)
                            .Item("40").Total = (TOTAL_PERCEPCIONES) * gPARAMS02.PremioPuntualidadCp
                        End If
                    End If
                End If
                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DIAS_AUSENTISMO As Double = .Item("DAUS").Total
                Dim DIAS_INCAPACIDAD As Double = .Item("DIPE").Total

                ' Clave	= 41
                ' Grupo	= DE
                ' Clasificación	= GR
                ' Tipo	= TE
                ' Nombre	= PREMIO DE ASISTENCIA
                ' Abreviatura	= PREMIO ASIST.
                ' NivelDeAplicacion	= AN
                ' UsoConceptos	= 
                ' TotalConcepto	= 41
                ' GeneradoPor	= 
                ' CardinalDeAplicacion	= 0
                ' SumaCardinalDeAplicacion	= 
                ' UsoSalarios	= 
                ' ImssImss	= SI
                ' ImssRetiro	= NO
                ' ImssCesantesVejez	= NO
                ' ImssInfonavit	= NO
                ' ImssCuotaFija	= NO
                ' ImssExcedente	= NO
                ' ImssPatronalPreventivo	= SI
                ' ImssPatronalRiesgo	= SI
                ' ImssTiempoExtra	= SI
                ' ImssReparto	= NO
                ' ImssPrestaciones	= NO
                ' ImssInvalidez	= NO
                ' FondoDeAhorro	= NO
                ' AfectaISN	= SI
                ' Capturado	= 1
                ' AplicaRetencion	= 0
                ' RedondeoResultado	= 0

                If .Item("41").Capturado Then
                    ' The captured path reads only Cap1, so Cap2 and Cap3 are ignored.
                    .Item("41").Total = .Item("41").Cap1
                Else
                    Dim UMA_DF As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' There is no split by worker type: every worker uses PremioAsistenciaCc, or
                    ' else PremioAsistenciaCp applied to the same items summed in p_40.
                    If gPARAMS02.PremioAsistenciaCc <> 0 Then
                        .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                    ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                        Dim TOTAL_PERCEPCIONES As Double = (.Item("01").Total + .Item("05").Total + .Item("06").Total + .Item("06B").Total + .Item("06A").Total + .Item("20").Total + .Item("02B").Total + .Item("02C").Total + .Item("02D").Total)
                        .Item("41").Total = (TOTAL_PERCEPCIONES) * gPARAMS02.PremioAsistenciaCp
                    End If
                End If
                .Item("41").Exento = 0
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                With mCONCEPTOS
                    Dim DIAS_PRO_RATA As Int32
                    Dim SUELDO_DIARIO As Double

                    ' Clave	= 42
                    ' Grupo	= DE
                    ' Clasificación	= GR
                    ' Tipo	= TE
                    ' Nombre	= FONDO DE AHORRO
                    ' Abreviatura	= FOND.AHOR.
                    ' NivelDeAplicacion	= AN
                    ' UsoConceptos	= 
                    ' TotalConcepto	= 42
                    ' GeneradoPor	= 
                    ' CardinalDeAplicacion	= 0
                    ' SumaCardinalDeAplicacion	= 
                    ' UsoSalarios	= 
                    ' ImssImss	= SI
                    ' ImssRetiro	= NO
                    ' ImssCesantesVejez	= NO
                    ' ImssInfonavit	= NO
                    ' ImssCuotaFija	= NO
                    ' ImssExcedente	= NO
                    ' ImssPatronalPreventivo	= SI
                    ' ImssPatronalRiesgo	= SI
                    ' ImssTiempoExtra	= SI
                    ' ImssReparto	= NO
                    ' ImssPrestaciones	= NO
                    ' ImssInvalidez	= NO
                    ' FondoDeAhorro	= SI
                    ' AfectaISN	= NO
                    ' Capturado	= 1
                    ' AplicaRetencion	= 0
                    ' RedondeoResultado	= 0
                    Dim UMA_DIARIO As Double = IIf(.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim UMA_DIARIO_EXENTO As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim MONTO_ANUAL_FONDO_AHORRO As Double = (UMA_DIARIO * 10) * 0.13
                    Dim EXENTO_ANUAL_FONDO_AHORRO As Double
                    MONTO_ANUAL_FONDO_AHORRO = MONTO_ANUAL_FONDO_AHORRO * mPERIODO.Dias
                    ' Exempt ceiling is 30 days of 10 UMA at 13%. For example, 100 * 30 * 10 *
                    ' 0.13 = 3900. Its base follows Exento_UMA, while UMA_DIARIO follows
                    ' AplicaUma, so the two can differ.
                    EXENTO_ANUAL_FONDO_AHORRO = (UMA_DIARIO_EXENTO * 30) * 10 * 0.13
                    ' Takes away what EX42 already holds in mANUALES, so only the remaining room
                    ' is exempt. For example, 3900 - 2500 leaves 1400, and 4000 already used is
                    ' floored to 0 on the next line.
                    EXENTO_ANUAL_FONDO_AHORRO = EXENTO_ANUAL_FONDO_AHORRO - mANUALES.Item("EX42").AcumuladoMensual
                    EXENTO_ANUAL_FONDO_AHORRO = IIf(EXENTO_ANUAL_FONDO_AHORRO <= 0, 0, EXENTO_ANUAL_FONDO_AHORRO)
                    Dim ANIO As Int32 = mPERIODO.Dias
                    Dim FECHA As Date = mPERIODO.FechaInicial
                    Dim PERIODO As Int32 = mPERIODO.Clave
                    Dim AFECTACION_FONDO_AHORRO As Double
                    Dim DESCUENTO_FONDO_AHORRO As Double
                    Dim PORCENTAJE_EMPLEADO As Double

                    ' The Int32 target rounds the summed day totals, with .5 going to the even
                    ' number, before incapacity and absence days are subtracted.
                    DIAS_PRO_RATA = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total

                    ' descuento de AUSENTISMOS, INCAPACIDAD PAGADO AL 100% y AL 50%
                    DIAS_PRO_RATA = DIAS_PRO_RATA - mTRABAJADOR.DiasIncapacidad
                    DIAS_PRO_RATA = DIAS_PRO_RATA - mTRABAJADOR.DiasAusentismo

                    ' SE CAPTURA EL MONTO DEL FONDO DE AHORRO
                    If .Item("42").Capturado Then
                        .Item("42").Total = .Item("42").Cap1
                        DESCUENTO_FONDO_AHORRO = .Item("42").Total

                        ' VALIDACION FONODO DE AHORRO, SE HACE PARA EL CASO DE QUE SE QUIERA APLICAR UN MONTO MAYOR DEL PERMITIDO, CON ESTO SE EVITA QUE SETEXCEDA
                        If DESCUENTO_FONDO_AHORRO > EXENTO_ANUAL_FONDO_AHORRO Then
                            .Item("42").Exento = EXENTO_ANUAL_FONDO_AHORRO
                        Else
                            .Item("42").Exento = DESCUENTO_FONDO_AHORRO
                        End If
                    Else

                        ' Only the first letter of TipoTrabajador counts. Any type starting with S
                        ' takes FondoAhorroSp.
                        If Mid(TRAB.TipoTrabajador.Trim, 1, 1) = "S" Then
                            PORCENTAJE_EMPLEADO = gPARAMS02.FondoAhorroSp
                        Else
                            PORCENTAJE_EMPLEADO = gPARAMS02.FondoAhorroCp
                        End If

                        ' NO APLICA CEROS
                        If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "25" Then
                            AFECTACION_FONDO_AHORRO = (UMA_DIARIO * 10) * PORCENTAJE_EMPLEADO
                            ' NO APLICA CEROS
                        ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "34" Then
                            AFECTACION_FONDO_AHORRO = (UMA_DIARIO * 12) * PORCENTAJE_EMPLEADO
                            ' SI APLICA CEROS
                        ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                            AFECTACION_FONDO_AHORRO = (UMA_DIARIO * 10) * 30 * PORCENTAJE_EMPLEADO
                            ' DIVIDIR ENTRE 30
                            If AFECTACION_FONDO_AHORRO <> 0 Then AFECTACION_FONDO_AHORRO = AFECTACION_FONDO_AHORRO / 30
                        End If


                        ' Whichever is lower per day is used: the salary share or the ceiling,
                        ' times the pro rata days. For example, salary 500 at 13% is 65, which is
                        ' below 130, so 15 days give 975. Salary 1200 gives 156, which is above
                        ' 130, so 15 days give 130 * 15 = 1950.
                        If TRAB.SueldoDiario * PORCENTAJE_EMPLEADO > AFECTACION_FONDO_AHORRO Then
                            SUELDO_DIARIO = AFECTACION_FONDO_AHORRO
                            DESCUENTO_FONDO_AHORRO = SUELDO_DIARIO * DIAS_PRO_RATA
                        Else
                            If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "25" Then
                                ' NO APLICA CEROS
                                ' TODOS LOS TRABAJADORES CON MAS DE 10 dias de SALARIO MINIMO DF
                                SUELDO_DIARIO = TRAB.SueldoDiario
                                DESCUENTO_FONDO_AHORRO = SUELDO_DIARIO * DIAS_PRO_RATA * PORCENTAJE_EMPLEADO
                            ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "34" Then
                                ' NO APLICA CEROS
                                ' TODOS LOS TRABAJADORES CON MAS DE 12 dias de SALARIO MINIMO DF
                                SUELDO_DIARIO = TRAB.SueldoDiario
                                DESCUENTO_FONDO_AHORRO = SUELDO_DIARIO * DIAS_PRO_RATA * PORCENTAJE_EMPLEADO
                            ElseIf Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                                ' SI APLICA CEROS
                                ' TODOS LOS TRABAJADORES CON MAS DE 10 dias de SALARIO MINIMO DF en 30
                                SUELDO_DIARIO = TRAB.SueldoDiario
                                DESCUENTO_FONDO_AHORRO = SUELDO_DIARIO * DIAS_PRO_RATA * PORCENTAJE_EMPLEADO
                            End If

                        End If

                        ' VALIDACION FONODO DE AHORRO, SE HACE PARA EL CASO DE QUE SE QUIERA APLICAR UN MONTO MAYOR DEL PERMITIDO, CON ESTO SE EVITA QUE SETEXCEDA
                        If DESCUENTO_FONDO_AHORRO > MONTO_ANUAL_FONDO_AHORRO Then
                            DESCUENTO_FONDO_AHORRO = MONTO_ANUAL_FONDO_AHORRO
                        End If

                        ' VALIDACION FONODO DE AHORRO, SE HACE PARA EL CASO DE QUE SE QUIERA APLICAR UN MONTO MAYOR DEL PERMITIDO, CON ESTO SE EVITA QUE SETEXCEDA
                        If DESCUENTO_FONDO_AHORRO > EXENTO_ANUAL_FONDO_AHORRO Then
                            .Item("42").Exento = EXENTO_ANUAL_FONDO_AHORRO
                        Else
                            .Item("42").Exento = DESCUENTO_FONDO_AHORRO
                        End If

                    End If

                    ' The same discount goes to 42, 54A and 54. The liquidation methods 44 and 44A
                    ' read saldos 54 and 54A, so these three must stay equal.
                    .Item("42").Total = DESCUENTO_FONDO_AHORRO
                    .Item("54A").Total = DESCUENTO_FONDO_AHORRO
                    .Item("54").Total = DESCUENTO_FONDO_AHORRO

                    ' This assigns EX42 rather than adding to it, and p_42B_FONDO_AHORRO_ESPECIAL_
                    ' later adds its own amount to EX42. So this method must run before p_42B, or
                    ' the special savings share is overwritten.
                    .Item("EX42").Total = .Item("42").Exento
                    ' PSGR gets only the taxable remainder of 42. The Gravado field of item 42 is
                    ' never set here.
                    .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42B_FONDO_AHORRO_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim FONDO_AHORRO_ESPECIAL As Double

                ' Clave	= 42B
                ' Grupo	= DE
                ' Clasificación	= GR
                ' Tipo	= TE
                ' Nombre	= AHORRO ESPECIAL
                ' Abreviatura	= AH.ESP.
                ' NivelDeAplicacion	= AN
                ' UsoConceptos	= 
                ' TotalConcepto	= 42B
                ' GeneradoPor	= 
                ' CardinalDeAplicacion	= 0
                ' SumaCardinalDeAplicacion	= 
                ' UsoSalarios	= 
                ' ImssImss	= SI
                ' ImssRetiro	= NO
                ' ImssCesantesVejez	= NO
                ' ImssInfonavit	= NO
                ' ImssCuotaFija	= NO
                ' ImssExcedente	= NO
                ' ImssPatronalPreventivo	= SI
                ' ImssPatronalRiesgo	= SI
                ' ImssTiempoExtra	= SI
                ' ImssReparto	= NO
                ' ImssPrestaciones	= NO
                ' ImssInvalidez	= NO
                ' FondoDeAhorro	= NO
                ' AfectaISN	= NO
                ' Capturado	= 1
                ' AplicaRetencion	= 0
                ' RedondeoResultado	= 0

                If .Item("42B").Capturado Then
                    If .Item("42B").Cap1 <> 0 Then
                        .Item("42B").Total = .Item("42B").Cap1
                    ElseIf .Item("42B").Cap2 <> 0 Then
                        .Item("42B").Total = .Item("42B").Cap2
                    ElseIf .Item("42B").Cap3 <> 0 Then
                        .Item("42B").Total = .Item("42B").Cap3
                    Else
                        .Item("42B").Total = 0
                    End If
                    FONDO_AHORRO_ESPECIAL = .Item("42B").Total
                End If

                ' When 42B is not captured, FONDO_AHORRO_ESPECIAL stays 0, so this clears the item
                ' and its 54E and 54F copies.
                .Item("42B").Total = FONDO_AHORRO_ESPECIAL
                .Item("54E").Total = FONDO_AHORRO_ESPECIAL
                .Item("54F").Total = FONDO_AHORRO_ESPECIAL

                ' These are accumulations. Calling the method twice in one run doubles EX42 and
                ' EXEN.
                .Item("EX42").Total += FONDO_AHORRO_ESPECIAL
                .Item("EXEN").Total += .Item("EX42").Total
                ' The special savings amount is fully exempt, so Gravado is always 0.
                .Item("42B").Exento = FONDO_AHORRO_ESPECIAL
                .Item("42B").Gravado = .Item("42B").Total - .Item("42B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_42B_FONDO_AHORRO_ESPECIAL_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")

                '   Clave	= 44
                '   Grupo	= EX
                '   Clasificación	= PE
                '   Tipo	= TE
                '   Nombre	= LIQUIDACIÓN FONDO DE AHORRO TRABAJADOR
                '   Abreviatura	= LIQ.FON.AH.
                '   NivelDeAplicacion	= AN
                '   UsoConceptos	=
                '   TotalConcepto	= 44
                '   GeneradoPor	=
                '   CardinalDeAplicacion	= 1
                '   SumaCardinalDeAplicacion	= 44
                '   UsoSalarios	=
                '   ImssImss	= NO
                '   ImssRetiro	= NO
                '   ImssCesantesVejez	= NO
                '   ImssInfonavit	= NO
                '   ImssCuotaFija	= NO
                '   ImssExcedente	= NO
                '   ImssPatronalPreventivo	= NO
                '   ImssPatronalRiesgo	= NO
                '   ImssTiempoExtra	= NO
                '   ImssReparto	= NO
                '   ImssPrestaciones	= NO
                '   ImssInvalidez	= NO
                '   FondoDeAhorro	= NO
                '   AfectaISN	= NO
                '   Capturado	= 1
                '   AplicaRetencion	= 0
                '   RedondeoResultado	= 0

                If .Capturado Then
                    ' Captured values override the imported saldo.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mPERIODO.IsFondoAhorro Then  ' Si se proceso la importacion de Saldos Iniciales de Fondo de Ahorro se descara el saldo a la depuracion
                    ' If there is no 54 saldo, Total keeps whatever it held on entry. Outside a
                    ' savings fund period, the uncaptured Total is also left as it was.
                    If mSALDOS.Item("54") IsNot Nothing Then .Total = mSALDOS.Item("54").Saldo
                End If

                ' The liquidation is fully exempt.
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' EX44 is assigned here and added to in p_44A_LiquidacionFondoAhorroEmpresa, so
                ' this method must run first or the company share is lost.
                mCONCEPTOS.Item("EX44").Total = .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")

                '   Clave	= 44A
                '   Grupo	= EX
                '   Clasificación	= PE
                '   Tipo	= TE
                '   Nombre	= LIQUIDACIÓN FONDO DE AHORRO EMPRESA
                '   Abreviatura	= LIQ.FON.EM.
                '   NivelDeAplicacion	= AN
                '   UsoConceptos	=
                '   TotalConcepto	= 44A
                '   GeneradoPor	=
                '   CardinalDeAplicacion	= 1
                '   SumaCardinalDeAplicacion	= 44
                '   UsoSalarios	=
                '   ImssImss	= NO
                '   ImssRetiro	= NO
                '   ImssCesantesVejez	= NO
                '   ImssInfonavit	= NO
                '   ImssCuotaFija	= NO
                '   ImssExcedente	= NO
                '   ImssPatronalPreventivo	= NO
                '   ImssPatronalRiesgo	= NO
                '   ImssTiempoExtra	= NO
                '   ImssReparto	= NO
                '   ImssPrestaciones	= NO
                '   ImssInvalidez	= NO
                '   FondoDeAhorro	= NO
                '   AfectaISN	= NO
                '   Capturado	= 1
                '   AplicaRetencion	= 0
                '   RedondeoResultado	= 0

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
                ElseIf mPERIODO.IsFondoAhorro Then  ' Si se proceso la importacion de Saldos Iniciales de Fondo de Ahorro se descara el saldo a la depuracion
                    If mSALDOS.Item("54A") IsNot Nothing Then .Total = mSALDOS.Item("54A").Saldo
                End If

                .Exento = .Total
                .Gravado = .Total - .Exento
                ' Adds onto EX44, which p_44_LiquidacionFondoAhorroTrabajador must already have
                ' set in this run.
                mCONCEPTOS.Item("EX44").Total += .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_45A_DESPENSA_EFECTIVO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Clave	= 45A
                    ' Grupo	= BC
                    ' Clasificación	= GR
                    ' Tipo	= TE
                    ' Nombre	= CANASTA BASICA EN EFECTIVO
                    ' Abreviatura	= CANAST.BAS.EF.
                    ' NivelDeAplicacion	= AN
                    ' UsoConceptos	= 
                    ' TotalConcepto	= 45A
                    ' GeneradoPor	= 
                    ' CardinalDeAplicacion	= 0
                    ' SumaCardinalDeAplicacion	= 
                    ' UsoSalarios	= 
                    ' ImssImss	= SI
                    ' ImssRetiro	= SI
                    ' ImssCesantesVejez	= SI
                    ' ImssInfonavit	= SI
                    ' ImssCuotaFija	= SI
                    ' ImssExcedente	= SI
                    ' ImssPatronalPreventivo	= SI
                    ' ImssPatronalRiesgo	= SI
                    ' ImssTiempoExtra	= SI
                    ' ImssReparto	= SI
                    ' ImssPrestaciones	= NO
                    ' ImssInvalidez	= NO
                    ' FondoDeAhorro	= NO
                    ' AfectaISN	= SI
                    ' Capturado	= 1
                    ' AplicaRetencion	= 0
                    ' RedondeoResultado	= 0

                    Dim DIAS_TRAB As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total

                    ' descuento de AUSENTISMOS, INCAPACIDAD PAGADO AL 100% y AL 50%
                    DIAS_TRAB = DIAS_TRAB - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo

                    Dim UMA_DIARIO As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Monthly cap is 30 UMA days, spread over the days of the month the period
                    ' starts in and scaled to the days worked. For example, UMA 100, a 28-day
                    ' month and 15 days give 3000 / 28 * 15 = 1607.14.
                    Dim DESPENSA As Double = UMA_DIARIO * 30
                    DESPENSA = DESPENSA / Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                    DESPENSA = DESPENSA * DIAS_TRAB

                    Dim UMA_COMPARADOR As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim PORCENTAJE_EMPLEADO As Double
                    Dim TOTAL_CANASTA_BASICA_EFECTIVO As Double

                    ' CANASTA BASICA EN EFECTIVO, FECHA EN QUE EL TOTOAL DE DIAS SE CARGAN EN EL MES ANTERIOR
                    Dim DIAS_AUS As Double

                    If .Item("45A").Capturado Then
                        If .Item("45A").Cap1 <> 0 Then
                            TOTAL_CANASTA_BASICA_EFECTIVO = .Item("45A").Cap1
                        ElseIf .Item("45A").Cap2 <> 0 Then
                            TOTAL_CANASTA_BASICA_EFECTIVO = .Item("45A").Cap2
                        ElseIf .Item("45A").Cap3 <> 0 Then
                            TOTAL_CANASTA_BASICA_EFECTIVO = .Item("45A").Cap3
                        Else
                            TOTAL_CANASTA_BASICA_EFECTIVO = 0
                        End If
                    Else

                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            PORCENTAJE_EMPLEADO = gPARAMS02.ValesDespensaSp
                        Else
                            PORCENTAJE_EMPLEADO = gPARAMS02.ValesDespensaCp
                        End If

                        ' These are the day totals already accumulated in the month from mANUALES.
                        ' They are added to the current days so the month-end payment covers the
                        ' whole month.
                        DIAS_AUS = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DICG").AcumuladoMensual
                        DIAS_AUS = DIAS_AUS + mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASM").AcumuladoMensual + mANUALES.Item("DIPE").AcumuladoMensual + mANUALES.Item("DIAST").AcumuladoMensual + mANUALES.Item("DINCAP").AcumuladoMensual

                        ' The calculated amount is set only in the month's final period. In other
                        ' periods, uncaptured it stays 0 and the item Total is left as it was.
                        If mPERIODO.IsMesFin Then
                            ' Daily value is the lower of the salary share and 40% of UMA. For
                            ' example, salary 300 at 10% gives 30, which is below 40, so 20 days
                            ' give 300 * 20 * 0.1 = 600. Salary 500 gives 50, which is above 40,
                            ' so 20 days give 40 * 20 = 800.
                            If mTRABAJADOR.SueldoDiario * PORCENTAJE_EMPLEADO > (UMA_COMPARADOR * 0.4) Then
                                TOTAL_CANASTA_BASICA_EFECTIVO = (UMA_COMPARADOR * 0.4) * (DIAS_TRAB + DIAS_AUS)
                            Else
                                TOTAL_CANASTA_BASICA_EFECTIVO = (mTRABAJADOR.SueldoDiario * (DIAS_TRAB + DIAS_AUS)) * PORCENTAJE_EMPLEADO
                            End If
                        End If

                        ' Rescales the cap from DIAS_TRAB days to DIAS_TRAB + DIAS_AUS days. For
                        ' example, 1607.14 / 15 * 20 = 2142.86. This needs DIAS_TRAB to be
                        ' nonzero.
                        DESPENSA = DESPENSA / DIAS_TRAB
                        DESPENSA = DESPENSA * (DIAS_TRAB + DIAS_AUS)
                        If TOTAL_CANASTA_BASICA_EFECTIVO > DESPENSA Then
                            TOTAL_CANASTA_BASICA_EFECTIVO = DESPENSA
                        End If
                    End If

                    ' The amount is cut to whole units toward zero through Decimal. For example,
                    ' 2142.86 becomes 2142.
                    If (TOTAL_CANASTA_BASICA_EFECTIVO - CDbl(Math.Truncate(CDec(TOTAL_CANASTA_BASICA_EFECTIVO)))) > 0.5 Then
                        TOTAL_CANASTA_BASICA_EFECTIVO = CDbl(Math.Truncate(CDec(TOTAL_CANASTA_BASICA_EFECTIVO)))
                    Else
                        TOTAL_CANASTA_BASICA_EFECTIVO = CDbl(Math.Truncate(CDec(TOTAL_CANASTA_BASICA_EFECTIVO)))
                    End If

                    ' Branch prefix 29 always gets 0. Elsewhere an amount of 19 or less does not
                    ' overwrite Total, which keeps its value from entry.
                    If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                        .Item("45A").Total = 0
                    ElseIf TOTAL_CANASTA_BASICA_EFECTIVO > 19 Then
                        .Item("45A").Total = TOTAL_CANASTA_BASICA_EFECTIVO
                    End If

                    ' Cash food allowance is always fully taxable here.
                    .Item("45A").Exento = 0
                    .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_45A_DESPENSA_EFECTIVO (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                ' The inner With wins, so .Item refers to mCONCEPTOS, not the worker.
                With mCONCEPTOS
                    ' Clave	= 46
                    ' Grupo	= PE
                    ' Clasificación	= GR
                    ' Tipo	= TE
                    ' Nombre	= SUBSIDIO POS POR INCAPACIDAD PARCIAL PERMANENTE
                    ' Abreviatura	= SUB.INCA.PAR.
                    ' NivelDeAplicacion	= AN
                    ' UsoConceptos	= 
                    ' TotalConcepto	= 46
                    ' GeneradoPor	= 
                    ' CardinalDeAplicacion	= 0
                    ' SumaCardinalDeAplicacion	= 
                    ' UsoSalarios	= 
                    ' ImssImss	= SI
                    ' ImssRetiro	= NO
                    ' ImssCesantesVejez	= NO
                    ' ImssInfonavit	= NO
                    ' ImssCuotaFija	= NO
                    ' ImssExcedente	= NO
                    ' ImssPatronalPreventivo	= SI
                    ' ImssPatronalRiesgo	= SI
                    ' ImssTiempoExtra	= SI
                    ' ImssReparto	= NO
                    ' ImssPrestaciones	= NO
                    ' ImssInvalidez	= NO
                    ' FondoDeAhorro	= SI
                    ' AfectaISN	= SI
                    ' Capturado	= 1
                    ' AplicaRetencion	= 0
                    ' RedondeoResultado	= 0

                    If gPARAMS02.Subsidio_Incap Then
                        ' Cap1 is days paid at 40% of daily salary, Cap2 is days at full salary,
                        ' and Cap3 is a direct amount. For example, salary 400 and Cap1 10 give
                        ' 400 * 0.4 * 10 = 1600. If all three are 0, Total is left as it was.
                        If .Item("46").Cap1 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If

                        ' SOLO PAGA SUELDO Y SE HACE EL PAGO GRAVABLE
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            .Item("46").Exento = 0
                            .Item("46").Gravado = .Item("46").Total
                        End If

                        ' SOLO PAGA SUELDO Y SE HACE EL PAGO EXENTO
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_46_Percepcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS.Item("46")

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

                ' Writes into the same item 46 as p_46_SUBSIDIO_POR_INCAP_, making the whole
                ' amount exempt. Whichever method runs last decides the split.
                .Exento = .Total
                .Gravado = 0
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46_Percepcion : " & ex.Message)
        End Try
    End Function


    Public Overridable Function p_46A_Becas_Capacitacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Clave	= 46A
                ' Grupo	= FA
                ' Clasificación	= GR
                ' Tipo	= TE
                ' Nombre	= BECAS DE CAPACITACION Y ADIESTRAMIENTO
                ' Abreviatura	= BECA CAP.
                ' NivelDeAplicacion	= AN
                ' UsoConceptos	= 
                ' TotalConcepto	= 46A
                ' GeneradoPor	= 
                ' CardinalDeAplicacion	= 1
                ' SumaCardinalDeAplicacion	= 46
                ' UsoSalarios	= 
                ' ImssImss	= NO
                ' ImssRetiro	= NO
                ' ImssCesantesVejez	= NO
                ' ImssInfonavit	= NO
                ' ImssCuotaFija	= NO
                ' ImssExcedente	= NO
                ' ImssPatronalPreventivo	= NO
                ' ImssPatronalRiesgo	= NO
                ' ImssTiempoExtra	= NO
                ' ImssReparto	= NO
                ' ImssPrestaciones	= NO
                ' ImssInvalidez	= NO
                ' FondoDeAhorro	= NO
                ' AfectaISN	= NO
                ' Capturado	= 1
                ' AplicaRetencion	= 0
                ' RedondeoResultado	= 0

                If .Item("46A").Cap1 <> 0 Then
                    .Item("46A").Total = .Item("46A").Cap1
                ElseIf .Item("46A").Cap2 <> 0 Then
                    .Item("46A").Total = .Item("46A").Cap2
                ElseIf .Item("46A").Cap3 <> 0 Then
                    .Item("46A").Total = .Item("46A").Cap3
                End If

                Dim DIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Exempt limit is one UMA per day of the month the period starts in. It always
                ' uses UMA_Diario regardless of AplicaUma. For example, UMA 100 in a 31-day month
                ' gives 3100.
                Dim PRESTACION_EXENTA = gPARAMS02.UMA_Diario * DIAS_MES

                ' A total above the limit is split. For example, 4000 gives 3100 to PSEX and 900
                ' to PSGR. Both are accumulations, so repeating the call in one run counts twice.
                If .Item("46A").Total > PRESTACION_EXENTA Then
                    .Item("PSEX").Total += PRESTACION_EXENTA
                    .Item("PSGR").Total += .Item("46A").Total - PRESTACION_EXENTA
                    .Item("46A").Exento = PRESTACION_EXENTA
                    .Item("46A").Gravado = .Item("46A").Total - PRESTACION_EXENTA
                Else
                    .Item("PSEX").Total += .Item("46A").Total
                    .Item("PSGR").Total += 0
                    .Item("46A").Exento = .Item("46A").Total
                    .Item("46A").Gravado = 0
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46A_Becas_Capacitacion : " & ex.Message)
        End Try
    End Function

    Public Overridable Function p_46Z_Becas_Educacionales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("46Z")
                ' Clave	= 46Z
                ' Grupo	= BE
                ' Clasificación	= GR
                ' Tipo	= TE
                ' Nombre	= BECAS EDUCACIONALES PARA DEPENDIENTES ECONOMICOS
                ' Abreviatura	= BECA EDU.
                ' NivelDeAplicacion	= AN
                ' UsoConceptos	= 
                ' TotalConcepto	= 46Z
                ' GeneradoPor	= 
                ' CardinalDeAplicacion	= 1
                ' SumaCardinalDeAplicacion	= 46
                ' UsoSalarios	= 
                ' ImssImss	= NO
                ' ImssRetiro	= NO
                ' ImssCesantesVejez	= NO
                ' ImssInfonavit	= NO
                ' ImssCuotaFija	= NO
                ' ImssExcedente	= NO
                ' ImssPatronalPreventivo	= NO
                ' ImssPatronalRiesgo	= NO
                ' ImssTiempoExtra	= NO
                ' ImssReparto	= NO
                ' ImssPrestaciones	= NO
                ' ImssInvalidez	= NO
                ' FondoDeAhorro	= NO
                ' AfectaISN	= NO
                ' Capturado	= 1
                ' AplicaRetencion	= 0
                ' RedondeoResultado	= 0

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


                Dim DIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim PRESTACION_EXENTA = gPARAMS02.UMA_Diario * DIAS_MES

                ' 46Z gets its own full monthly limit, separate from the limit already applied to
                ' 46A.
                If .Total > PRESTACION_EXENTA Then
                    mCONCEPTOS.Item("PSEX").Total += PRESTACION_EXENTA
                    mCONCEPTOS.Item("PSGR").Total += .Total - PRESTACION_EXENTA
                    .Exento = PRESTACION_EXENTA
                    .Gravado = .Total - PRESTACION_EXENTA
                Else
                    mCONCEPTOS.Item("PSEX").Total += .Total
                    mCONCEPTOS.Item("PSGR").Total += 0
                    .Exento = .Total
                    .Gravado = 0
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46Z_Becas_Educacionales : " & ex.Message)
        End Try
    End Function


    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' There is no Capturado check. With all Caps at 0, Total keeps its value from
                ' entry and is still added to PGR1.
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' This accumulates. The adjustment is added to PGR1 once per call and is fully
                ' taxable.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


End Class
