' Works out one worker's day counts and employer provisions for a pay period (vacation, payroll,
' effective, seventh-day, absence, incapacity, special-permission and rest days, plus
' social-welfare exemption, IMSS, INFONAVIT and aguinaldo amounts). Every method reads and writes
' the Total and Cap1 of concepts keyed by code in the shared CONCEPTOS collection, so they pass
' results to each other only through it. For example, DNOM uses DVAC and SEPD, SEPD uses DNOM and
' DVIG, and the provisions use DNOM, DPEND, DAUS and DINCAP, so the caller's order decides which
' values each one sees. Global settings in gPARAMS02 and global tables choose the branches and
' rates. Each method shows any exception in a message box instead of rethrowing, which leaves the
' concepts as they were at the point of failure.
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_NOMINA


Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO



    ''' <summary>
    ''' Counts the worker's rows in gdtVACACIONES whose FECHA falls inside a date window and stores
    ''' that count in DVAC.Total. When TipoCorteVacaciones is "A" the window uses the period's cut
    ''' dates; otherwise it uses the plain period dates.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dias As Integer = 0
            Dim condicion As String
            Dim fechaInicial As Date
            Dim fechaFinal As Date
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                fechaInicial = PERIODO.FechaCorteInicial
                fechaFinal = PERIODO.FechaCorteFinal
            Else
                fechaInicial = PERIODO.FechaInicial
                fechaFinal = PERIODO.FechaFinal
            End If
            ' If the worker's last movement falls inside the window, counting starts there. For
            ' example, with a window of the 1st to the 15th and a last movement on the 10th, only
            ' rows from the 10th to the 15th are counted.
            If (TRABAJADOR.FechaUltimoMov >= fechaInicial And TRABAJADOR.FechaUltimoMov <= fechaFinal) Then
                fechaInicial = TRABAJADOR.FechaUltimoMov
            End If
            'Buscando vacaciones en el sistema NUEVO
            condicion = "(clave_trabajador='" & TRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(fechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaFinal, "dd/MM/yyyy") & "')"

            ' Each row that matches the filter adds one to the count; no match gives 0.
            dias = gdtVACACIONES.Select(condicion).Length
            CONCEPTOS("DVAC").Total = dias

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets DNOM. A captured DNOM copies Cap1 into both DNOM and DVIG. Otherwise the value comes
    ''' from worked days, vacation, seventh day and absences, depending on PagoVigencia, and a
    ''' negative result is clamped to 0.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oatDias As Double = 0
        Dim ausdias As Double = 0
        Dim Diasdenom As Double = 0
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DNOM").Capturado Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' In the PagoVigencia "SI" path oatDias and ausdias are still 0, so the result
                    ' is DiasTrabajados - DVAC + SEPD. For example, 15 - 2 + 2.5 = 15.5.
                    CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                    Diasdenom = CONCEPTOS("DNOM").Total
                    CONCEPTOS("DNOM").Total = Diasdenom - (oatDias + ausdias) + CONCEPTOS("SEPD").Total
                Else
                    Dim vdDIAS As Double
                    ' Payroll type "1" outside the year-end period, with DVIG over 6, starts from
                    ' 6 plus SEPD; any other case starts from worked days plus SEPD.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And CONCEPTOS("DVIG").Total > 6 And Not PERIODO.IsAnioFin Then
                        vdDIAS = 6 + CONCEPTOS("SEPD").Total
                    Else
                        vdDIAS = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                    End If
                    ' Vacation and DIASC days are subtracted from the base. The absence sum
                    ' ausdias is only kept in a local here and is not taken out of DNOM.
                    oatDias = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                    ausdias = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                    CONCEPTOS("DNOM").Total = vdDIAS - oatDias  'Dias a pagar sin ausentismo
                    ' Applies the same six-day cap after the subtraction. For example, DVIG 7,
                    ' SEPD 1.17 and DVAC 0 give 7.17, which becomes 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And CONCEPTOS("DNOM").Total > 6 And Not PERIODO.IsAnioFin Then
                        CONCEPTOS("DNOM").Total = 6
                    End If
                    If CONCEPTOS("DNOM").Total < 0 Then
                        CONCEPTOS("DNOM").Total = 0
                    End If

                    'Aqui se toman seis o mas dias que se cosideran ausentismo

                    CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                    ' Together with DIASF just above, each absence concept's current Total is
                    ' stored in its Cap1. c_DAUS_DiasAusentismos and c_DINCAP_DiasIncapacidad
                    ' prefer a nonzero Cap1, so if they run after this method they take these
                    ' values instead of the worker's own figures.
                    CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                    CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                    CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                    CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                    CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                    CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                    CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total
                    ' DAUS.Cap1 adds only DIASF, DIASO, DIASP, DIASR and DIASS; it leaves out
                    ' DINCAP, DIASM and DIAST.
                    CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                    CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                    ' This assignment replaces the one above it, so DAUS.Total ends as the sum of
                    ' all eight absence concepts, including DINCAP.
                    CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                End If
                ' This clamp also covers the PagoVigencia "SI" path.
                If CONCEPTOS("DNOM").Total < 0 Then
                    CONCEPTOS("DNOM").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the configured social-welfare concepts into 49 and exempts them up to a daily
    ''' minimum-wage amount times paid days. The exempt part is added to EXEN and the rest to PGR1.
    ''' For example, a 100 per-day amount over 15 days gives a cap of 1500; a sum of 1800 then gives
    ''' EX49 1500 and 300 taxable.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim exencionPS As Double
            Dim conceptoPS As Object
            Dim salarioMinimo As Double
            ' Assigning the Double sum to an Integer rounds to the nearest whole number with ties
            ' to even, so 15.5 becomes 16 and 14.5 becomes 14.
            Dim totalDias As Integer = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            salarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO) * totalDias
            ' Truncation drops the cents of the cap, so 1234.56 becomes 1234.
            salarioMinimo = Decimal.Truncate(salarioMinimo)
            For Each conceptoPS In gPARAMS02.ConceptosPrevisionSocial
                ' The loop adds onto whatever 49 already held on entry, and each listed code must
                ' exist in CONCEPTOS.
                CONCEPTOS("49").Total += CONCEPTOS(conceptoPS).Total
            Next
            ' Takes the smaller of the total and the cap, which becomes both EX49 and the Exento
            ' part of 49.
            exencionPS = IIf(CONCEPTOS("49").Total <= salarioMinimo, CONCEPTOS("49").Total, salarioMinimo)
            CONCEPTOS("EX49").Total = exencionPS
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
            CONCEPTOS("PGR1").Total += CONCEPTOS("49").Total - CONCEPTOS("EX49").Total
            CONCEPTOS("49").Exento = exencionPS
            CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVAC with a nonzero Cap1 takes Cap1. A captured zero, or an uncaptured worker
    ''' whose DiasVacaciones is 0 or less, leaves DVAC as it was, including any count that
    ''' c_DVAC_DiasDeVacaciones wrote earlier.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '22/12/2014
            'Buscando vacaciones

            If CONCEPTOS("DVAC").Capturado Then
                If CONCEPTOS("DVAC").Cap1 <> 0 Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If
            Else
                Dim dias As Integer = 0
                dias = TRABAJADOR.DiasVacaciones
                If dias > 0 Then
                    CONCEPTOS("DVAC").Total = dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVIG, the effective days. A captured DVIG uses Cap1; otherwise it is worked days minus
    ''' vacation, DIASC and DPXP, with a six-day cap and a floor of 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim diasva As Double = 0
        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado Then

                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                'Se temaban los dias de incapacidad porque el IMSS ya se hacia cargo de ello, 
                'pero ahora, más reciente no se toman en cuenta para el pago de la nomina
                'Se pide quitar esas condiciones para que la empresa pague los 3 premeros dias de incapacidad.

                diasva = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                Dim vlFalt As Double
                vlFalt = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total


                ' For example, 15 worked days with DVAC 2, DIASC 1 and DPXP 0 gives 12.
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - diasva


                ' Mid takes the first character of the category; an empty category matches neither
                ' "S" nor "Q". Categories starting with "S" are capped at 6 days outside the
                ' year-end period.
                If Mid(PERIODO.Categoria, 1, 1) = "S" And CONCEPTOS("DVIG").Total > 6 And Not PERIODO.IsAnioFin Then
                    CONCEPTOS("DVIG").Total = 6
                End If

                ' For these Q-category minimum-wage workers of the listed companies and branches,
                ' DVIG is set to the plain difference. The S-category cap above never applies to
                ' them.
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.SueldoDiario = gPARAMS02.SalarioMinimoZona And (TRABAJADOR.ClaveCompania = "003" Or TRABAJADOR.ClaveCompania = "005") And (TRABAJADOR.ClaveSucursal = "042" Or TRABAJADOR.ClaveSucursal = "043")) Then
                    CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - diasva
                End If

                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the seventh day as days divided by 6 and, when PagoVigencia is "NO" and DAUS is
    ''' under 7, scales leave and absence days by 1.1666. Otherwise it sets DAUS to 7.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try

            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SEP As Object
            If gPARAMS02.PagoVigencia = "NO" Then
                SEP = CONCEPTOS("DNOM").Total / 6
            Else
                SEP = CONCEPTOS("DVIG").Total / 6
            End If
            ' SEPD.Cap1 uses DNOM as it stands at this point, while c_DNOM_DiasDeNomina adds
            ' SEPD.Total, so the order of these two methods decides which value each one reads.
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            ' For example, DVIG 6 and DINCAP 0 give a SEPD.Total of 1.
            CONCEPTOS("SEPD").Total = (CONCEPTOS("DVIG").Total + CONCEPTOS("DINCAP").Total) / 6
            'marzo 2015
            If gPARAMS02.PagoVigencia = "NO" And CONCEPTOS("DAUS").Total < 7 Then
                ' Values of 1 or more are scaled in place, so 3 becomes 3.4998. Anything below 1,
                ' including fractions such as 0.5, becomes 0. Running this method a second time
                ' would scale the totals again.
                CONCEPTOS("DIASF").Total = IIf(CONCEPTOS("DIASF").Total >= 1, CONCEPTOS("DIASF").Total * 1.1666, 0)
                CONCEPTOS("DIASM").Total = IIf(CONCEPTOS("DIASM").Total >= 1, CONCEPTOS("DIASM").Total * 1.1666, 0)
                CONCEPTOS("DIAST").Total = IIf(CONCEPTOS("DIAST").Total >= 1, CONCEPTOS("DIAST").Total * 1.1666, 0)
                CONCEPTOS("DIASO").Total = IIf(CONCEPTOS("DIASO").Total >= 1, CONCEPTOS("DIASO").Total * 1.1666, 0)
                CONCEPTOS("DIASP").Total = IIf(CONCEPTOS("DIASP").Total >= 1, CONCEPTOS("DIASP").Total * 1.1666, 0)
                CONCEPTOS("DIASR").Total = IIf(CONCEPTOS("DIASR").Total >= 1, CONCEPTOS("DIASR").Total * 1.1666, 0)
                CONCEPTOS("DIASS").Total = IIf(CONCEPTOS("DIASS").Total >= 1, CONCEPTOS("DIASS").Total * 1.1666, 0)
                CONCEPTOS("DIASC").Total = IIf(CONCEPTOS("DIASC").Total >= 1, CONCEPTOS("DIASC").Total * 1.1666, 0)

                CONCEPTOS("DIASX").Total = IIf(CONCEPTOS("DIASX").Total >= 1, CONCEPTOS("DIASX").Total * 1.1666, 0)

                'marzo 20155
                CONCEPTOS("DVAC").Total = IIf(CONCEPTOS("DVAC").Total >= 1, CONCEPTOS("DVAC").Total * 1.1666, 0)

                ' DINCAP is not scaled but is still included when DAUS is rebuilt from the
                ' adjusted totals.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

            Else
                CONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DAUS, or any nonzero Cap1, takes Cap1; otherwise DAUS is the worker's
    ''' DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated within the period, inclusive at both
    ''' ends, and stores the count in DPE. When GetAusentismos returns Nothing, the count is 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim dias As Integer = 0
            Dim condicion As String
            Dim tablaaus As DataTable
            System.Diagnostics.Debug.WriteLine("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal)

            tablaaus = TRABAJADOR.GetAusentismos()

            If tablaaus IsNot Nothing Then

                ' DataTable filter expressions read #...# date literals as month/day/year, which
                ' is why the dates are formatted as MM/dd/yyyy.
                condicion = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                dias = tablaaus.Select(condicion).Length

            End If

            System.Diagnostics.Debug.WriteLine("FechaInicial : " & PERIODO.FechaInicial & "   FechaFinal : " & PERIODO.FechaFinal & "  total: " & dias)
            CONCEPTOS("DPE").Total = dias

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC.Total without any adjustment.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as DAUS: a captured value or a nonzero Cap1 wins; otherwise the value
    ''' is the worker's DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds eight IMSS employer-cost parts into PIMSP and also stores the invalidity part in PROIV
    ''' and the severance/old-age part in PROCV. Rates are percentages, so they are divided by 100.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim datos As DataRow()

            Dim salario_minimo As Double = gPARAMS02.SalarioMinimoDf
            Dim salario_minimo_x_25 As Double = salario_minimo * 25
            Dim salario_minimo_x_3 As Double = salario_minimo * 3
            ' Rows are sorted by FECHA descending, so datos(0) is the newest rate set not
            ' later than the period end. With no row every rate stays 0.
            datos = dbPORCIMSS.Select("FECHA<='" & PERIODO.FechaFinal & "'", "FECHA DESC")
            Dim CUOTA_FIJA_PATRONAL As Double
            Dim EXCEDENTE_PATRONAL As Double
            Dim PRESTACIONES_DINERO_PATRONAL As Double
            Dim GASTOS_MEDICOS_PENSIONADOS_PATRONAL As Double
            Dim RETIRO_PATRONAL As Double
            Dim INVALIDEZ_VIDA_PATRONAL As Double
            Dim GUARDERIAS_PATRONAL As Double
            Dim TOPE_SALARIOS_MINIMOS As Double
            Dim CESANTIA_VEJEZ_PATRONAL As Double
            Dim APORTACION_EMPESA_INFONAVIT As Double

            If datos.Length > 0 Then
                Dim dato As DataRow = datos(0)
                CUOTA_FIJA_PATRONAL = dato("cfp")
                EXCEDENTE_PATRONAL = dato("cpp")
                PRESTACIONES_DINERO_PATRONAL = dato("pdp")
                GASTOS_MEDICOS_PENSIONADOS_PATRONAL = dato("crpp")
                INVALIDEZ_VIDA_PATRONAL = dato("ivp")
                GUARDERIAS_PATRONAL = dato("guard")
                TOPE_SALARIOS_MINIMOS = dato("ivst")
                RETIRO_PATRONAL = IIf(Not IsDBNull(dato("retiro")), dato("retiro"), 0)
                CESANTIA_VEJEZ_PATRONAL = IIf(Not IsDBNull(dato("cvp")), dato("cvp"), 0)
                APORTACION_EMPESA_INFONAVIT = IIf(Not IsDBNull(dato("APINF")), dato("APINF"), 0)
            End If

            ' Assigning to Integer rounds these totals, so a DAUS of 3.4998 after
            ' c_SEPD_SeptimoDia scaling counts as 3 here.
            Dim DAUS As Integer = CONCEPTOS("DAUS").Total
            Dim DINCAP As Integer = CONCEPTOS("DINCAP").Total
            ' The first matching employer-registry row gives the work-risk percentage; when no row
            ' matches, it is 0.
            datos = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            Dim RIESGOTRABAJO As Double
            If datos.Length > 0 Then
                Dim row As DataRow = datos(0)
                RIESGOTRABAJO = row("RIESGO_TRABAJO")
            Else
                RIESGOTRABAJO = 0
            End If

            ' The fixed fee, excess, cash-benefit and pensioner parts subtract only incapacity
            ' days; the later parts subtract absence days as well.
            Dim pimsp1 As Double = salario_minimo * (PERIODO.Dias - DINCAP) * (CUOTA_FIJA_PATRONAL / 100)
            Dim pimsp2 As Double
            ' The excess part applies only above three minimum wages. For example, with a minimum
            ' of 100, an integrated salary of 400, 15 days and a rate of 1.1, it is (400 - 300) ×
            ' 15 × 0.011 = 16.5.
            If mTRABAJADOR.SueldoIntegrado > salario_minimo_x_3 Then
                pimsp2 = (mTRABAJADOR.SueldoIntegrado - salario_minimo_x_3) * (PERIODO.Dias - DINCAP) * (EXCEDENTE_PATRONAL / 100)
            Else
                pimsp2 = 0
            End If
            Dim pimsp3 As Double = (mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - DINCAP) * (PRESTACIONES_DINERO_PATRONAL / 100))
            Dim pimsp4 As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - DINCAP) * (GASTOS_MEDICOS_PENSIONADOS_PATRONAL / 100)
            Dim pimsp5 As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (DINCAP + DAUS)) * (RIESGOTRABAJO / 100)
            Dim pimsp6 As Double
            ' At 25 minimum wages or more, the base becomes the minimum times ivst from the rate
            ' table instead of the integrated salary.
            If mTRABAJADOR.SueldoIntegrado >= salario_minimo_x_25 Then
                pimsp6 = (salario_minimo * TOPE_SALARIOS_MINIMOS) * (PERIODO.Dias - (DINCAP + DAUS)) * (INVALIDEZ_VIDA_PATRONAL / 100)
            Else
                pimsp6 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (DINCAP + DAUS)) * (INVALIDEZ_VIDA_PATRONAL / 100)
            End If
            Dim pimsp7 As Double = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (DINCAP + DAUS)) * (GUARDERIAS_PATRONAL / 100)
            Dim pimsp8 As Double
            If mTRABAJADOR.SueldoIntegrado >= salario_minimo_x_25 Then
                pimsp8 = (salario_minimo * TOPE_SALARIOS_MINIMOS) * (PERIODO.Dias - (DINCAP + DAUS)) * (CESANTIA_VEJEZ_PATRONAL / 100)
                Dim aportacionINFONAVIT = (salario_minimo * TOPE_SALARIOS_MINIMOS) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (APORTACION_EMPESA_INFONAVIT / 100)
            Else
                pimsp8 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias - (DINCAP + DAUS)) * (CESANTIA_VEJEZ_PATRONAL / 100)
                Dim aportacionINFONAVIT = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * (APORTACION_EMPESA_INFONAVIT / 100)
            End If
            CONCEPTOS("PROIV").Total = pimsp6
            CONCEPTOS("PROCV").Total = pimsp8

            CONCEPTOS("PIMSP").Total = pimsp1 + pimsp2 + pimsp3 + pimsp4 + pimsp5 + pimsp6 + pimsp7 + pimsp8
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the INFONAVIT provision as 5% of the integrated salary times period days minus
    ''' absence days. For example, 400 × (15 - 2) × 0.05 = 260. DAUS is rounded to an Integer first.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DAUS As Integer = CONCEPTOS("DAUS").Total
            CONCEPTOS("PINFP").Total = (TRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - (DAUS))) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Looks up the aguinaldo days for the worker type and seniority year, then prorates them over
    ''' paid days (DNOM + DPEND) at the daily salary. When no row matches, PROAG is 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim datos As DataRow()
            ' Full anniversaries reached by the period end, plus one. Someone hired in
            ' December whose period ends the next January gets 0 + 1 = 1.
            Dim AntDiasTotal As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The seniority is compared as a quoted text value against the antiguedad column.
            datos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntDiasTotal & "'")
            Dim provAgui As Double
            If datos.Length > 0 Then
                ' Uses floating-point division, so 15 aguinaldo days, 15 paid days and a daily
                ' salary of 300 give 15 / 365 × 15 × 300 ≈ 184.93.
                provAgui = CInt(datos(0)("dias_aguinaldo")) / 365 * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PROAG").Total = provAgui
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

End Class
