' Computes per-worker day counts and employer provisions for a payroll run, writing each result
' into the Total (and for SEPD also Cap1) of a concept looked up by key in the concept collection.
' The day functions fill DVIG, SEPD, DAUS, DPE, DDESC and DINCAP from the worker, the period,
' manual captures or the worker's absence table. The provision functions then read those totals
' (DAUS, DINCAP, DNOM, DPEND) together with the global tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION and the parameters in gPARAMS02, so the day concepts must be filled before
' the provisions that read them. Every function except the _G_ wrappers catches its own
' exceptions, shows them in a message box and stops at the failing step. The _G_ variants forward
' to MOD_FUNCIONES.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Windows.Forms
Imports MinetraCore.v5
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_FUNCIONES

Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets DVIG. A captured value in Cap1 wins. Otherwise DVIG is the worker's DiasTrabajados
    ''' minus the DVAC, DIASC and DPXP totals, so those three concepts must already be computed. For
    ''' example, 15 worked days with DVAC 2, DIASC 1 and DPXP 0 gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim diasFaltas As Double = 0
        Dim diasSuspension As Double = 0

        Try

            'Inicializa variables
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' The Capturado flag alone selects the manual value, even when Cap1 is 0.
            If CONCEPTOS.Item("DVIG").Capturado = True Then

                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1

            Else
                diasFaltas = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPXP").Total

                ' The suspension total is used only by the check below and is never subtracted
                ' from DVIG.
                diasSuspension = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

                CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - diasFaltas

                ' When PagoVigencia is "NO", the category starts with "Q" and suspensions exceed
                ' the worked days, DVIG is reset to the full DiasTrabajados, which undoes the
                ' subtraction above. For example, 15 worked days with 16 suspension days gives 15.
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(PERIODO.Categoria, 1, 1) = "Q" And diasSuspension > TRABAJADOR.DiasTrabajados) Then

                    CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados

                End If

                ' The result is floored at 0. For example, 15 worked days with 20 subtracted days
                ' gives -5, which becomes 0.
                If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills SEPD from DNOM and DVIG, which must be set first, and also overwrites DAUS. Because
    ''' c_DAUS_DiasAusentismos also writes DAUS, whichever of the two runs later decides the DAUS
    ''' value that the provisions read.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            'Inicializa variables
            TRABAJADOR = mTRABAJADOR

            With mPERIODO
                With mCONCEPTOS

                    Dim nominal

                    If gPARAMS02.PagoVigencia = "NO" Then
                        nominal = .Item("DNOM").Total / 6
                    Else

                        nominal = .Item("DVIG").Total / 6
                    End If

                    ' Cap1 holds the DNOM share and Total the DVIG share, each divided by 6. For
                    ' example, DVIG 12 gives a SEPD Total of 2.
                    .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                    .Item("SEPD").Total = .Item("DVIG").Total / 6
                    ' Periods of exactly 7 days get no SEPD; both values are zeroed.
                    If mPERIODO.Dias = 7 Then
                        .Item("SEPD").Cap1 = 0
                        .Item("SEPD").Total = 0

                    End If

                    ' When PagoVigencia is "NO", DAUS is the sum of eight absence-type concepts,
                    ' all of which must already hold their totals. Otherwise DAUS is set to 7.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                    Else
                        .Item("DAUS").Total = 7
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" + TRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DAUS from a manual capture or from the worker's DiasAusentismo. The extra collections
    ''' in the signature are not read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'Inicializa variables

            With mTRABAJADOR
                With mCONCEPTOS

                    ' A nonzero Cap1 counts as a capture even when Capturado is False.
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado = True Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1

                    Else

                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date falls within the period, both ends
    ''' inclusive, and stores that count in DPE. Each matching row counts as one day.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializa variables
            Dim ConceptosX As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO

            Dim dtAUSENTISMO As DataTable
            Dim condicionAUSENTISMO As String
            Dim diasAUSENTISMOS As Integer


            With mTRABAJADOR
                ConceptosX = mCONCEPTOS
                PERIODO = mPERIODO

                dtAUSENTISMO = .GetAusentismos()

                ' When the worker has no absence table, the count keeps its default of 0, so DPE
                ' is still set, to 0.
                If dtAUSENTISMO IsNot Nothing Then
                    ' The filter uses DataTable expression syntax: dates go between # marks in
                    ' month/day/year order, and the type is matched with an IN list.
                    condicionAUSENTISMO = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND" &
                                      " (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND" &
                                       " (tipo_ausentismo IN ('PE'))"

                    diasAUSENTISMOS = dtAUSENTISMO.Select(condicionAUSENTISMO).Length
                End If

                ConceptosX("DPE").Total = diasAUSENTISMOS

            End With

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC with no capture override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializa variables

            With mTRABAJADOR
                mCONCEPTOS("DDESC").Total = .DiasDescanso

            End With

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets DINCAP with the same rule as DAUS: a nonzero Cap1 or the Capturado flag selects Cap1,
    ''' and otherwise the worker's DiasIncapacidad is used. The IMSS provision subtracts this value
    ''' from the contribution days.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Inicializa variables

            With mCONCEPTOS

                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1

                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If

            End With



        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Forwards to the MOD_FUNCIONES version, which also receives the annual concept collection.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

    End Function
    ''' <summary>
    ''' Builds the PIMSP provision as the sum of eight parts, each of the form wage × contribution
    ''' days × rate / 100, and also stores two of the parts in PROIV and PROCV. It reads DAUS and
    ''' DINCAP, which must already be computed.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim PERIODO As CLS_PERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim dias As Integer
            Dim sueldoCuotaFija As Double
            Dim sueldo25UMA As Double
            Dim sueldo3UMA As Double
            Dim porPrestaciones As Double
            Dim porExcedentes As Double
            Dim porPrestacionesDinero As Double
            Dim porRiesgosTrabajo As Double
            Dim porInvVida As Double
            Dim porGuarderias As Double
            Dim porIvSobreTasaAdicional As Double
            Dim porRetirosCesantia As Double
            Dim porRetirosVejez As Double
            Dim porCuotaPatronal As Double

            Dim porcentaje_infonavit As Double

            Dim IMSS As Double
            Dim PRESTACIONES As Double
            Dim PRESTACIONES_DINERO As Double
            Dim RIESGOS As Double
            Dim INV_VIDA As Double
            Dim GUARDERIAS As Double
            Dim RETIROS_CESANTIA_VEJEZ As Double
            Dim EXCEDENTE_SUELDO As Double

            Dim dtPORCENTAJES() As DataRow
            Dim condicion As String
            Dim diasFALTAS As Integer
            Dim diasINCAPACIDAD As Integer
            Dim renglon As DataRow

            Dim dias_descuento_infonavit As Double
            Dim monto_infonavit As Double

            'Inicializa variables
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' The fixed-fee base is the daily UMA when the PIMSP concept's AplicaUma is "SI", and
            ' the minimum wage otherwise. For example, a base of 100 gives a 25× cap of 2500 and a
            ' 3× threshold of 300.
            sueldoCuotaFija = IIf(CONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            sueldo25UMA = sueldoCuotaFija * 25
            sueldo3UMA = sueldoCuotaFija * 3

            dias = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            '**************************************************
            'obtener porcentajes de imss
            '
            'FECHA	cfp	cpp	pdp	crpp	ivp	guard	ivst
            '**************************************************
            Dim DIAS_CORREGIDOS As Integer = 0

            ' Rates come from the newest row dated on or before the start of the pay period.
            ' With no such row, every rate stays 0 and PIMSP ends at 0.
            dtPORCENTAJES = dbPORCIMSS.Select("FECHA<=#" & PERIODO.FechaInicial.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            ' Of the rates read here, the first seven are converted directly, so a DBNull in any
            ' of them throws and the Catch leaves PIMSP unset. The last three fall back to 0 when
            ' null.
            If dtPORCENTAJES.Length > 0 Then

                renglon = dtPORCENTAJES(0)

                porCuotaPatronal = renglon("cfp")

                porExcedentes = renglon("cpp")

                porPrestaciones = renglon("pdp")

                porPrestacionesDinero = renglon("crpp")

                porInvVida = renglon("ivp")

                porGuarderias = renglon("guard")

                porIvSobreTasaAdicional = renglon("ivst")

                porRetirosCesantia = IIf(IsDBNull(renglon("retiro")) = False, renglon("retiro"), 0)
                porRetirosVejez = IIf(IsDBNull(renglon("cvp")) = False, renglon("cvp"), 0)
                porcentaje_infonavit = IIf(IsDBNull(renglon("APINF")) = False, renglon("APINF"), 0)
            End If

            '**************************
            'obtiene dias de ausentismo y de incapacidad
            condicion = "CLAVE_TRABAJADOR=''"
            ' Absences that are not incapacity days are DAUS minus DINCAP, with CInt rounding to
            ' the nearest integer. For example, DAUS 3 and DINCAP 1 give 2 absence days and 1
            ' incapacity day.
            diasFALTAS = CInt(CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DINCAP").Total)
            diasINCAPACIDAD = CInt(CONCEPTOS.Item("DINCAP").Total)

            '**************************
            'obtienen riesgo de trabajo del trabajador
            dtPORCENTAJES = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave + "'")

            If dtPORCENTAJES.Length > 0 Then
                renglon = dtPORCENTAJES(0)
                porRiesgosTrabajo = renglon("RIESGO_TRABAJO")

            Else
                porRiesgosTrabajo = 0
            End If


            '**************************************
            'en funcion de los dias calcula el IMSS

            IMSS = sueldoCuotaFija * (PERIODO.Dias + DIAS_CORREGIDOS - diasINCAPACIDAD) * (porCuotaPatronal / 100)

            ' Only the part of the integrated wage above 3× the base pays the excess rate. For
            ' example, a wage of 500 over a 300 threshold bills 200 per day.
            If mTRABAJADOR.SueldoIntegrado > sueldo3UMA Then
                EXCEDENTE_SUELDO = (mTRABAJADOR.SueldoIntegrado - sueldo3UMA) * (PERIODO.Dias + DIAS_CORREGIDOS - diasINCAPACIDAD) * (porExcedentes / 100)
            Else
                EXCEDENTE_SUELDO = 0
            End If

            PRESTACIONES = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_CORREGIDOS - diasINCAPACIDAD) * (porPrestaciones / 100)

            PRESTACIONES_DINERO = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_CORREGIDOS - diasINCAPACIDAD) * (porPrestacionesDinero / 100)

            RIESGOS = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_CORREGIDOS - (diasINCAPACIDAD + diasFALTAS)) * (porRiesgosTrabajo / 100)

            ' At or above 25× the base, IV is billed on the base times the ivst factor instead of
            ' the integrated wage. This branch also omits DIAS_CORREGIDOS from the day count.
            If mTRABAJADOR.SueldoIntegrado >= sueldo25UMA Then
                INV_VIDA = sueldoCuotaFija * porIvSobreTasaAdicional * (PERIODO.Dias - (diasINCAPACIDAD + diasFALTAS)) * (porInvVida / 100)
            Else
                INV_VIDA = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_CORREGIDOS - (diasINCAPACIDAD + diasFALTAS)) * (porInvVida / 100)
            End If

            GUARDERIAS = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + DIAS_CORREGIDOS - (diasINCAPACIDAD + diasFALTAS)) * (porGuarderias / 100)

            ' The same 25× cap decides whether the retirement and old-age part uses the base times
            ' ivst or the integrated wage, with the cvp rate in both branches.
            If mTRABAJADOR.SueldoIntegrado >= sueldo25UMA Then
                RETIROS_CESANTIA_VEJEZ = sueldoCuotaFija *
                                         porIvSobreTasaAdicional *
                                         (PERIODO.Dias + DIAS_CORREGIDOS - (diasINCAPACIDAD + diasFALTAS)) *
                                         (porRetirosVejez / 100)

                dias_descuento_infonavit = CONCEPTOS.Item("DNOM").Total

                monto_infonavit = CONCEPTOS.Item("DPEND").Total

                monto_infonavit = (porcentaje_infonavit / 100)
            Else
                RETIROS_CESANTIA_VEJEZ = mTRABAJADOR.SueldoIntegrado *
                                         (PERIODO.Dias + DIAS_CORREGIDOS - (diasINCAPACIDAD + diasFALTAS)) *
                                         (porRetirosVejez / 100)

                dias_descuento_infonavit = mTRABAJADOR.SueldoIntegrado

                monto_infonavit = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total

                monto_infonavit = (porcentaje_infonavit / 100)
            End If

            ' PROIV and PROCV keep their parts separately. The same amounts are also included in
            ' the PIMSP total below.
            CONCEPTOS("PROIV").Total = INV_VIDA

            CONCEPTOS("PROCV").Total = RETIROS_CESANTIA_VEJEZ

            CONCEPTOS("PIMSP").Total = IMSS +
                                                       EXCEDENTE_SUELDO +
                                                       PRESTACIONES +
                                                       PRESTACIONES_DINERO +
                                                       RIESGOS +
                                                       INV_VIDA +
                                                       GUARDERIAS +
                                                       RETIROS_CESANTIA_VEJEZ

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Forwards to the MOD_FUNCIONES version, which also receives the annual concept collection.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

    End Function
    ''' <summary>
    ''' PINFP is the integrated wage × (period days + adjustment − DAUS) × 0.05. DAUS must already
    ''' be final when this runs.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim dias As Integer = 0
                        Dim dias_diferencia As Integer = 0

                        dias = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        ' One extra day is added only when all five conditions hold: the month of
                        ' the start date has 31 days, the category starts with "Q", the period
                        ' ends the month, the worker type starts with "C", and PagoConfianza is
                        ' True. AGUI, PVAC and SAR repeat this test.
                        If dias = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                            dias_diferencia = 1
                        End If

                        Dim diasFALTAS As Integer

                        diasFALTAS = CInt(mCONCEPTOS.Item("DAUS").Total)
                        ' For example, a wage of 400 in a 15-day qualifying period with 2 absence
                        ' days gives 400 × 14 × 0.05 = 280.
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + dias_diferencia - diasFALTAS) * 0.05

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Accrues PROAG from the year-end bonus days found in dbTIPOSINTEGRACION for the worker type
    ''' and seniority. The row is prorated over 365 days across the DNOM plus DPEND days and priced
    ''' at the daily wage.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Inicializa variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim aguinaldo As Double

            Dim aguinaldoINTEGRACION As Integer

            Dim renglon As DataRow
            Dim dtTIPOS_INTEGRACION_FILTRADO() As DataRow

            Dim antiguedadTRABAJADOR As Integer


            'Inicializa variables
            CONCEPTOS = mCONCEPTOS

            ' Seniority is the completed years plus one. A hire in December and a period end the
            ' next January give 1.
            antiguedadTRABAJADOR = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The seniority is compared as a quoted text value, and only the first matching row is
            ' used.
            dtTIPOS_INTEGRACION_FILTRADO = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' AND antiguedad = '" & antiguedadTRABAJADOR & "'")

            ' With no matching row, aguinaldo stays 0 and PROAG is written as 0.
            If dtTIPOS_INTEGRACION_FILTRADO.Length > 0 Then

                renglon = dtTIPOS_INTEGRACION_FILTRADO(0)

                aguinaldoINTEGRACION = renglon("dias_aguinaldo")

                ' For example, 15 bonus days, 15 payable days and a daily wage of 365 give 15/365
                ' × 15 × 365 = 225.
                aguinaldo = (aguinaldoINTEGRACION / 365) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS.Item("PROAG").Total = aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes AGUI the same way as PROAG, except that the qualifying 31-day half-month adds one
    ''' day to the payable days.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Inicializa variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            Dim aguinaldo As Double
            Dim antiguedadTRABAJADOR As Integer

            Dim aplica_periodo_confianza As Integer = 0

            Dim dtTIPOS_INTEGRACION_FILTRADO() As DataRow

            'Inicliaza veriables
            CONCEPTOS = mCONCEPTOS

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            Dim dias As Integer = 0
            dias = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            If dias = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                aplica_periodo_confianza = 1
            End If

            antiguedadTRABAJADOR = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dtTIPOS_INTEGRACION_FILTRADO = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' AND antiguedad = '" & antiguedadTRABAJADOR & "'")

            If dtTIPOS_INTEGRACION_FILTRADO.Length > 0 Then

                Dim renglon As DataRow

                renglon = dtTIPOS_INTEGRACION_FILTRADO(0)

                Dim aguinaldoINTEGRACION As Integer

                aguinaldoINTEGRACION = renglon("dias_aguinaldo")
                ' For example, with 15 bonus days, 15 payable days, the extra day and a daily wage
                ' of 365, the result is 15/365 × 16 × 365 = 240 instead of 225.
                aguinaldo = (aguinaldoINTEGRACION / 365) * ((CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) + aplica_periodo_confianza) * mTRABAJADOR.SueldoDiario


            End If

            CONCEPTOS.Item("AGUI").Total = aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Accrues PVAC from the dias_vacaciones column of the same table and seniority lookup, with
    ''' the same payable-day and extra-day rules as AGUI.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Inicializa variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO

            Dim vacaciones As Double

            Dim renglon As DataRow

            Dim vacacionesINTEGRACION As Integer
            Dim antiguedadTRABAJADOR As Integer
            Dim dtTIPOS_INTEGRACION_FILTRADO() As DataRow

            Dim aplica_periodo_confianza As Integer = 0
            'Inicializa variables
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            Dim dias As Integer = 0
            dias = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            If dias = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                aplica_periodo_confianza = 1
            End If

            antiguedadTRABAJADOR = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dtTIPOS_INTEGRACION_FILTRADO = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' AND antiguedad = '" & antiguedadTRABAJADOR & "'")

            ' With no matching row, vacaciones stays 0 and PVAC is written as 0.
            If dtTIPOS_INTEGRACION_FILTRADO.Length > 0 Then

                renglon = dtTIPOS_INTEGRACION_FILTRADO(0)

                vacacionesINTEGRACION = renglon.Item("dias_vacaciones")
                vacaciones = vacacionesINTEGRACION / 365 * ((CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) + aplica_periodo_confianza) * mTRABAJADOR.SueldoDiario

            End If

            CONCEPTOS.Item("PVAC").Total = vacaciones

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Accrues PROPV as the vacation accrual times porcentaje_prima / 100, without the extra
    ''' half-month day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Inicializa variables
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PROV_PRIMA_VACACIONES As Double

            Dim renglon As DataRow

            Dim vacacionesINTEGRACION As Integer
            Dim percPrimaVacacionesINTEGRACION As Double

            Dim antiguedadTRABAJADOR As Integer
            Dim dtTIPOS_INTEGRACION_FILTRADO() As DataRow

            'Inicializa variables
            CONCEPTOS = mCONCEPTOS
            antiguedadTRABAJADOR = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dtTIPOS_INTEGRACION_FILTRADO = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim() + "' AND antiguedad = '" & antiguedadTRABAJADOR & "'")

            If dtTIPOS_INTEGRACION_FILTRADO.Length > 0 Then

                renglon = dtTIPOS_INTEGRACION_FILTRADO(0)

                vacacionesINTEGRACION = renglon.Item("dias_vacaciones")
                percPrimaVacacionesINTEGRACION = renglon.Item("porcentaje_prima")

                ' For example, 12 vacation days, 15 payable days, a daily wage of 365 and a 25%
                ' premium give 12/365 × 15 × 365 × 0.25 = 45.
                PROV_PRIMA_VACACIONES = vacacionesINTEGRACION / 365 * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (percPrimaVacacionesINTEGRACION / 100)

            End If

            CONCEPTOS.Item("PROPV").Total = PROV_PRIMA_VACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Forwards to the MOD_FUNCIONES version, which also receives the annual concept collection.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_G_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

    End Function
    ''' <summary>
    ''' SAR is the integrated wage × (period days + the qualifying extra day − DAUS) × 0.02. DAUS
    ''' must already hold its final value.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim PERIODO As CLS_PERIODO
            Dim SAR As Double
            Dim diasFaltas As Integer
            Dim aplica_periodo_confianza As Integer = 0

            'Inicializa variables
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            Dim dias As Integer = 0
            dias = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            If dias = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                aplica_periodo_confianza = 1
            End If

            diasFaltas = CInt(CONCEPTOS.Item("DAUS").Total)

            ' For example, a wage of 400 in a 15-day period with 1 absence day and no extra day
            ' gives 400 × 14 × 0.02 = 112.
            SAR = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + aplica_periodo_confianza - diasFaltas) * 0.02

            CONCEPTOS.Item("SAR").Total = SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for active workers of type "SAB" in company "003" and branch
    ''' "043". For every other worker, AYDE is not written and keeps whatever total it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Inicializa variables
            Dim ConceptosX As CLS_COLLECTION_CONCEPTOS

            Dim TRABAJADOR As CLS_TRABAJADORc

            'Inicializa variables
            With mTRABAJADOR
                ConceptosX = mCONCEPTOS

                TRABAJADOR = mTRABAJADOR

                If TRABAJADOR.Activo = True Then
                    If TRABAJADOR.TipoTrabajador.Trim() = "SAB" Then
                        If TRABAJADOR.ClaveCompania.Trim() = "003" And TRABAJADOR.ClaveSucursal.Trim() = "043" Then
                            ConceptosX("AYDE").Total = 210
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try

    End Function

End Class
