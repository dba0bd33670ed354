' Payroll routines that compute one or more concepts for a worker and a period. Each method reads
' other concepts from the collection (by short code, through Total, Cap1 and Capturado), worker
' fields and the global gPARAMS02 settings and lookup tables, then writes its result into a
' concept's Total instead of returning it, so call order matters. c_SEPD_SeptimoDia reads the DVIG
' total left by c_DVIG_DiasTrabajados. The provisions read DAUS, DINCAP, DNOM and DPEND, and
' c_PERC_PERCEPCIONES_ sums whatever totals exist when it runs. Each method catches its own
' exceptions and shows a message box, so an error leaves the target concept as it was or only
' partly updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.CORE
#Region "Formulas Crystal Ext  "
Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO


#Region "PERCEPCIONES"

    ''' <summary>
    ''' Computes DVIG. A captured value in Cap1 always wins. Otherwise it is the worker's worked
    ''' days minus the days counted as DVAC, DIASC and DPXP. Example: 15 worked days, DVAC 3, DIASC
    ''' 0 and DPXP 1 give 11.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORC, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORC
        Dim mPerd As CLS_PERIODO
        Dim mCONCP As CLS_COLLECTION_CONCEPTOS
        Dim Vacaciones As Double = 0
        Dim Faltas As Double = 0
        Try
            mTRAB = mTRABAJADOR
            mPerd = mPERIODO
            mCONCP = mCONCEPTOS

            If mCONCP("DVIG").Capturado Then
                mCONCP("DVIG").Total = mCONCP("DVIG").Cap1
            Else
                Vacaciones = mCONCP("DVAC").Total + mCONCP("DIASC").Total + mCONCP("DPXP").Total
                ' The absence total is used only in the test below. It never reduces DVIG
                ' directly.
                Faltas = mCONCP("DIASF").Total + mCONCP("DIASO").Total + mCONCP("DIASP").Total + mCONCP("DIASR").Total + mCONCP("DIASS").Total
                mCONCP("DVIG").Total = mTRAB.DiasTrabajados - Vacaciones

                ' Only when vigencia is not paid, the period category starts with "Q" and absences
                ' exceed worked days does DVIG go back to the full worked days, dropping the
                ' vacation deduction. The inner test uses And, so both sides are evaluated.
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(mPerd.Categoria, 1, 1) = "Q" And Faltas > mTRAB.DiasTrabajados) Then
                    mCONCP("DVIG").Total = mTRAB.DiasTrabajados
                End If

                ' The clamp runs after the override, so vacation days larger than worked days give
                ' 0, not a negative count.
                If mCONCP("DVIG").Total < 0 Then mCONCP("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets SEPD as one sixth of the days: Cap1 from DNOM and Total from DVIG, so DVIG 12 gives 2.
    ''' It also sets DAUS. It must run after c_DVIG_DiasTrabajados, whose DVIG total it reads.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORC, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORC

        Try
            mTRAB = mTRABAJADOR
            Dim mPerd As CLS_PERIODO = mPERIODO

            Dim mCONCP As CLS_COLLECTION_CONCEPTOS
            Dim mSEPD As Double


            mCONCP = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mSEPD = mCONCP("DNOM").Total / 6
            Else
                mSEPD = mCONCP("DVIG").Total / 6
            End If

            mCONCP("SEPD").Cap1 = mCONCP("DNOM").Total / 6
            mCONCP("SEPD").Total = mCONCP("DVIG").Total / 6

            ' A 7-day period carries no separate seventh day, so both SEPD values are zeroed after
            ' they are computed.
            If mPerd.Dias = 7 Then
                mCONCP("SEPD").Cap1 = 0
                mCONCP("SEPD").Total = 0
            End If

            ' DAUS is overwritten here as well as in c_DAUS_DiasAusentismos, so whichever runs
            ' later decides the value the provisions see.
            If gPARAMS02.PagoVigencia = "NO" Then

                ' Without vigencia pay, DAUS is the sum of the eight absence and incapacity
                ' concepts. With it, DAUS is the fixed value 7.
                mCONCP("DAUS").Total = mCONCP("DIASF").Total + mCONCP("DINCAP").Total + _
                                       mCONCP("DIASM").Total + mCONCP("DIAST").Total + mCONCP("DIASO").Total + _
                                       mCONCP("DIASP").Total + mCONCP("DIASR").Total + _
                                       mCONCP("DIASS").Total



            Else
                mCONCP("DAUS").Total = 7

            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes DAUS from Cap1 when Cap1 is nonzero or the concept is marked captured. Because of the
    ''' Or, a nonzero Cap1 counts even without the flag. Otherwise DAUS comes from the worker's
    ''' DiasAusentismo.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mTraba As CLS_TRABAJADORC


            mTraba = mTRABAJADOR


            With mCONCEPTOS

                If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                    .Item("DAUS").Total = .Item("DAUS").Cap1
                Else
                    .Item("DAUS").Total = mTraba.DiasAusentismo
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts special-permission absences (type 'PE') whose date falls inside the period, both ends
    ''' inclusive. Each matching row counts as one day.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORC, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTraba As CLS_TRABAJADORC
            Dim mCONCP As CLS_COLLECTION_CONCEPTOS
            Dim mPerd As CLS_PERIODO
            Dim dtausentismos As DataTable
            Dim strFiltro As String
            Dim total As Integer

            mTraba = mTRABAJADOR
            mCONCP = mCONCEPTOS
            mPerd = mPERIODO

            dtausentismos = mTraba.GetAusentismos

            ' With no absence table, total keeps its initial 0, so DPE is still written, as 0.
            If Not dtausentismos Is Nothing Then

                ' The dates go between # marks, which the DataTable filter syntax treats as date
                ' literals in month/day/year order.
                strFiltro = "(fecha_ausentismo>=#" & Format(mPerd.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPerd.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                total = dtausentismos.Select(strFiltro).Length
            End If
            mCONCP.Item("DPE").Total = total
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC. No captured override applies.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORC, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DDESC").Total = mTRABAJADOR.DiasDescanso
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same rule as c_DAUS_DiasAusentismos, applied to DINCAP: a nonzero Cap1 or the captured flag
    ''' gives Cap1, otherwise the worker's incapacity days.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISIONES"

    ''' <summary>
    ''' Builds the IMSS provision from eight terms. Each term is a base salary, times a day count,
    ''' times a percentage rate. The rates come from the latest dbPORCIMSS row, and the work-risk
    ''' rate comes from the worker's row in gdtREgPATRONALES.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORC
            Dim mPerd As CLS_PERIODO
            Dim mCONCP As CLS_COLLECTION_CONCEPTOS
            Dim ValorUMA As Double
            Dim Minimo As Double
            Dim minimoMasVeinticinco As Double
            Dim minimoMasTres As Double
            Dim DiasDelMes As Integer
            Dim rows() As DataRow
            Dim nuevaFila As DataRow
            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim RTP As Double
            Dim ivp As Double
            Dim gdp As Double
            Dim ivstp As Double
            Dim retiro As Double
            Dim IMSSFIJO As Double
            Dim IMSSVARIABLE As Double
            Dim IMSSPREMIO As Double
            Dim protot As Double
            Dim IMSSRIESGO As Double
            Dim IMSSFIJODF As Double
            Dim IMSSVARIABLEDF As Double
            Dim IMSSVARIABLEHIP As Double
            Dim ProOrd As Double
            Dim pie As Double
            Dim invpen As Double
            Dim ProvIV As Double
            Dim ProvRV As Double
            Dim ProvAP As Double


            mTRAB = mTRABAJADOR
            mPerd = mPERIODO
            mCONCP = mCONCEPTOS

            ' The base unit is the daily UMA when the PIMSP concept says "SI", otherwise the
            ' minimum-wage parameter. The 3× and 25× multiples below are the thresholds for the
            ' excess and capped terms.
            ValorUMA = IIf(mCONCP("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Minimo = ValorUMA
            minimoMasVeinticinco = ValorUMA * 25
            minimoMasTres = ValorUMA * 3
            DiasDelMes = DateTime.DaysInMonth(DateAndTime.Year(mPerd.FechaInicial), DateAndTime.Month(mPerd.FechaInicial))

            ' remanente is never changed in this method, so the "+ remanente" in every day count
            ' adds nothing here.
            Dim remanente As Integer = 0

            ' The rate row is the latest one dated on or before the period's final date. With no
            ' row, every rate stays 0 and only the risk term can be nonzero.
            rows = dbPORCIMSS.Select("FECHA<='" & mPerd.FechaFinal & "'", "FECHA DESC")

            If rows.Length > 0 Then
                nuevaFila = rows(0)
                CFP = nuevaFila("cfp")
                CPP = nuevaFila("cpp")
                PDP = nuevaFila("pdp")
                CRPP = nuevaFila("crpp")
                ivp = nuevaFila("ivp")
                gdp = nuevaFila("guard")
                ivstp = nuevaFila("ivst")
                ' Only retiro, cvp and APINF fall back to 0 when null. A null in the other rate
                ' columns fails the Double conversion and goes to the Catch, leaving PIMSP, PROIV
                ' and PROCV unchanged.
                retiro = IIf(Not IsDBNull(nuevaFila("retiro")), nuevaFila("retiro"), 0)
                ProvIV = IIf(Not IsDBNull(nuevaFila("cvp")), nuevaFila("cvp"), 0)
                ProvRV = IIf(Not IsDBNull(nuevaFila("APINF")), nuevaFila("APINF"), 0)

            End If
            Dim DAUS As Integer
            Dim DIA_INCAP As Integer
            ' The local DAUS is the absence total minus the incapacity days, so DIA_INCAP + DAUS
            ' below equals the full DAUS total. Example: DAUS total 3 and DINCAP 1 give local DAUS
            ' 2, and the later terms subtract 3 days.
            DAUS = mCONCP("DAUS").Total - mCONCP("DINCAP").Total
            DIA_INCAP = mCONCP("DINCAP").Total


            ' Only the first matching employer-registration row is used. When there is none, the
            ' risk rate is 0 and IMSSRIESGO is 0.
            rows = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rows.Length > 0 Then
                nuevaFila = rows(0)
                RTP = nuevaFila("RIESGO_TRABAJO")
            Else
                RTP = 0
            End If

            ' The fixed and excess terms subtract only incapacity days. The risk, disability and
            ' retirement-related terms further down subtract all absence days.
            IMSSFIJO = ValorUMA * ((mPerd.Dias + remanente) - DIA_INCAP) * (CFP / 100)
            If mTRABAJADOR.SueldoIntegrado > (minimoMasTres) Then
                ' Only the part of the integrated salary above 3 units is charged. Example: unit
                ' 100, integrated salary 500, 15 days, no incapacity, CPP 1.1 give (500 − 300) ×
                ' 15 × 0.011 = 33.
                IMSSVARIABLE = (mTRABAJADOR.SueldoIntegrado - (minimoMasTres)) * ((mPerd.Dias + remanente) - DIA_INCAP) * (CPP / 100)
            Else
                IMSSVARIABLE = 0
            End If

            IMSSPREMIO = mTRABAJADOR.SueldoIntegrado * ((mPerd.Dias + remanente) - DIA_INCAP) * (PDP / 100)
            protot = mTRABAJADOR.SueldoIntegrado * ((mPerd.Dias + remanente) - DIA_INCAP) * (CRPP / 100)
            IMSSRIESGO = mTRABAJADOR.SueldoIntegrado * (((mPerd.Dias + remanente) - (DIA_INCAP + DAUS))) * (RTP / 100)

            ' From 25 units upward, the base is ValorUMA × ivstp instead of the worker's
            ' integrated salary. The same switch applies to IMSSVARIABLEHIP below.
            If mTRABAJADOR.SueldoIntegrado >= (minimoMasVeinticinco) Then
                IMSSFIJODF = ValorUMA * ivstp * ((mPerd.Dias) - (DIA_INCAP + DAUS)) * (ivp / 100)
            Else
                IMSSFIJODF = mTRABAJADOR.SueldoIntegrado * (((mPerd.Dias + remanente)) - (DIA_INCAP + DAUS)) * (ivp / 100)
            End If

            ProOrd = mTRABAJADOR.SueldoIntegrado * (((mPerd.Dias + remanente) - (DIA_INCAP + DAUS))) * (gdp / 100)

            If mTRABAJADOR.SueldoIntegrado >= minimoMasVeinticinco Then
                IMSSVARIABLEHIP = ValorUMA * ivstp * (((mPerd.Dias + remanente)) - (DIA_INCAP + DAUS)) * (ProvIV / 100)
                pie = (mCONCP("DNOM").Total + mCONCP("DPEND").Total) * 0
                invpen = (ProvRV / 100) * 0
            Else
                IMSSVARIABLEHIP = mTRABAJADOR.SueldoIntegrado * (((mPerd.Dias + remanente)) - (DIA_INCAP + DAUS)) * (ProvIV / 100)
                pie = mTRABAJADOR.SueldoIntegrado
                invpen = (mCONCP("DNOM").Total + mCONCP("DPEND").Total) * (ProvRV / 100) * 0
            End If


            ' PROIV and PROCV hold two of the terms. PIMSP holds the sum of all eight, so the two
            ' are counted inside it too.
            mCONCP("PROIV").Total = IMSSFIJODF
            mCONCP("PROCV").Total = IMSSVARIABLEHIP
            mCONCP("PIMSP").Total = IMSSFIJO + IMSSVARIABLE + IMSSPREMIO + protot + IMSSRIESGO + IMSSFIJODF + ProOrd + IMSSVARIABLEHIP

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes PINFP as 5% of integrated salary over the period days, less the DAUS total. It must
    ''' run after DAUS is settled.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORa As CLS_TRABAJADORC
            Dim mPERIODOS As CLS_PERIODO
            Dim mCONCEPTOSS As CLS_COLLECTION_CONCEPTOS
            Dim total As Integer
            Dim INCAPS As Integer

            mTRABAJADORa = mTRABAJADOR
            mCONCEPTOSS = mCONCEPTOS
            mPERIODOS = mPERIODO

            'Remanente del 31 al 30
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODOS.FechaInicial), DateAndTime.Month(mPERIODOS.FechaInicial))

            Dim remanente As Integer = 0

            ' One extra day is added only when the period starts in a 31-day month, the category
            ' starts with "Q", the period closes the month, the worker type starts with "C" and
            ' PagoConfianza is on. The same test appears in the aguinaldo, vacation and SAR
            ' provisions.
            If DiasDelMes = 31 And Mid(mPERIODOS.Categoria, 1, 1) = "Q" And mPERIODOS.IsMesFin And Mid(mTRABAJADORa.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                remanente = 1
            End If
            ' Despite its name, INCAPS holds the full DAUS total, not just incapacity days.
            INCAPS = mCONCEPTOSS("DAUS").Total


            ' Example: integrated salary 400, 15 period days, remanente 1, DAUS 2 give 400 × 14 ×
            ' 0.05 = 280.
            mCONCEPTOSS("PINFP").Total = mTRABAJADORa.SueldoIntegrado * ((mPERIODOS.Dias + remanente) - INCAPS) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues aguinaldo for the days paid: the table's aguinaldo days / 365 × (DNOM + DPEND) ×
    ''' daily salary. Unlike c_AGUI_PROVISION_AGUINALDO_, it adds no remanente day.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCP As CLS_COLLECTION_CONCEPTOS
            Dim AnHab As Integer
            Dim rows() As DataRow
            Dim nuevaFila As DataRow
            Dim DiasAgui As Double


            mCONCP = mCONCEPTOS

            ' AnHab is the current service year: the completed years plus one. Hired in
            ' December with the period ending the next January gives 1.
            AnHab = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The lookup matches the worker type and the service year. Only the first row is used,
            ' and with no row the provision is 0.
            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnHab & "'")

            If rows.Length > 0 Then
                nuevaFila = rows(0)
                ' Example: 15 aguinaldo days, DNOM 15, DPEND 0, daily salary 300 give 15 / 365 ×
                ' 15 × 300 ≈ 184.93.
                DiasAgui = CInt(nuevaFila("dias_aguinaldo")) / 365 * (mCONCP("DNOM").Total + mCONCP("DPEND").Total) * mTRABAJADOR.SueldoDiario
            Else
                DiasAgui = 0
            End If

            mCONCP("PROAG").Total = DiasAgui

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same formula as c_PROAG_PROVISION_AGUINALDO_, written to AGUI. It adds the month-end
    ''' remanente day to the days paid.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCP As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORC
            Dim mPerd As CLS_PERIODO
            Dim AnHab As Integer
            Dim rows() As DataRow
            Dim nuevaFila As DataRow
            Dim DiasAgui As Double

            Dim remanente As Integer = 0

            mCONCP = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPerd = mPERIODO


            Dim DiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPerd.FechaInicial), DateAndTime.Month(mPerd.FechaInicial))


            If DiasDelMes = 31 And Mid(mPerd.Categoria, 1, 1) = "Q" And mPerd.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then

                remanente = 1

            End If

            AnHab = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnHab & "'")
            If rows.Length > 0 Then
                nuevaFila = rows(0)
                ' With remanente 1, the example of 15 paid days becomes 16, giving 15 / 365 × 16 ×
                ' 300 ≈ 197.26.
                DiasAgui = CInt(nuevaFila("dias_aguinaldo")) / 365 * (mCONCP("DNOM").Total + mCONCP("DPEND").Total + remanente) * mTRAB.SueldoDiario
            Else
                DiasAgui = 0
            End If

            mCONCP("AGUI").Total = DiasAgui

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues vacation pay the same way as AGUI, including the remanente day, but uses the table's
    ''' vacation days and writes PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCP As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORC
            Dim mPerd As CLS_PERIODO
            Dim AnHab As Integer
            Dim rows() As DataRow
            Dim nuevaFila As DataRow
            Dim Vac As Double

            Dim remanente As Integer = 0

            mCONCP = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPerd = mPERIODO


            Dim DiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPerd.FechaInicial), DateAndTime.Month(mPerd.FechaInicial))


            If DiasDelMes = 31 And Mid(mPerd.Categoria, 1, 1) = "Q" And mPerd.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then

                remanente = 1

            End If

            AnHab = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnHab & "'")
            If rows.Length > 0 Then
                nuevaFila = rows(0)
                ' Example: 12 vacation days, DNOM 15, DPEND 0, remanente 0, daily salary 300 give
                ' 12 / 365 × 15 × 300 ≈ 147.95.
                Vac = CInt(nuevaFila("dias_vacaciones")) / 365 * (mCONCP("DNOM").Total + mCONCP("DPEND").Total + remanente) * mTRAB.SueldoDiario
            Else
                Vac = 0
            End If

            mCONCP("PVAC").Total = Vac

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues vacation premium: the vacation provision without the remanente day, multiplied by
    ''' the table's premium percentage.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCP As CLS_COLLECTION_CONCEPTOS
            Dim AnHab As Integer
            Dim rows() As DataRow
            Dim nuevaFila As DataRow
            Dim DiasPrima As Double
            Dim April As Double

            mCONCP = mCONCEPTOS

            AnHab = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            rows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnHab & "'")

            If rows.Length > 0 Then
                nuevaFila = rows(0)
                Dim DvP As Integer = CInt(nuevaFila("dias_vacaciones"))
                Dim idp As Double = CDbl(nuevaFila("porcentaje_prima"))
                DiasPrima = DvP / 365 * (mCONCP("DNOM").Total + mCONCP("DPEND").Total) * mTRABAJADOR.SueldoDiario
                ' Example: the ≈147.95 vacation amount at a 25 percentage gives ≈36.99.
                April = DiasPrima * (idp / 100)
            Else
                DiasPrima = 0
            End If
            ' April keeps its default 0 when no table row matches, so PROPV is written as 0 in
            ' that case.
            mCONCP("PROPV").Total = April
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes SAR as 2% of integrated salary over the period days plus any remanente day, less
    ''' the DAUS total.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCP As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORC
            Dim mPerd As CLS_PERIODO
            Dim Sar As Double

            Dim remanente As Integer = 0

            mCONCP = mCONCEPTOS
            mTRAB = mTRABAJADOR
            mPerd = mPERIODO

            Dim DiasDelMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPerd.FechaInicial), DateAndTime.Month(mPerd.FechaInicial))

            If DiasDelMes = 31 And Mid(mPerd.Categoria, 1, 1) = "Q" And mPerd.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                remanente = 1

            End If
            ' Despite its name, DiaIncap holds the full DAUS total.
            Dim DiaIncap As Integer = mCONCP("DAUS").Total

            ' Example: integrated salary 400, 15 days, remanente 0, DAUS 0 give 400 × 15 × 0.02 =
            ' 120.
            Sar = mTRABAJADOR.SueldoIntegrado * ((mPerd.Dias + remanente) - DiaIncap) * 0.02

            mCONCP("SAR").Total = Sar

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function


#Region "ADMINISTRACION"

#End Region

#End Region
    ''' <summary>
    ''' Sets AYDE to 210 only for an active worker of type "SAB" in company "003" and branch "043".
    ''' In every other case AYDE is left as it was, not reset to 0.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCP As CLS_COLLECTION_CONCEPTOS
            Dim mTRAB As CLS_TRABAJADORC

            mCONCP = mCONCEPTOS
            mTRAB = mTRABAJADOR

            If mTRAB.Activo Then
                If mTRAB.TipoTrabajador.Trim = "SAB" Then
                    If mTRAB.ClaveCompania.Trim = "003" And mTRAB.ClaveSucursal.Trim = "043" Then
                        mCONCP("AYDE").Total = 210
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals perceptions. It must run after every perception concept has been computed, since it
    ''' only reads the current totals.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORC,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCP As CLS_CONCEPTO

            ' Both accumulators are reset first, so repeated runs do not add onto the previous
            ' result.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCONCP In mCONCEPTOS

                ' A "P" concept with Totaliza set counts toward PERC. A "P" concept of class
                ' "AJUSTE" counts toward NOGR. A concept meeting both tests counts in both totals.
                If mCONCP.TipoConcepto.Trim = "P" And mCONCP.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCP.Total
                End If
                If mCONCP.TipoConcepto.Trim = "P" And mCONCP.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCONCP.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
#End Region
