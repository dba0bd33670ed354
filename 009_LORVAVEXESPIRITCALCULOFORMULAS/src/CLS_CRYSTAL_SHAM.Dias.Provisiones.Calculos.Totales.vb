' Computes one payroll concept per method for a worker and a period: day counts, employer
' provisions, and the sums of perceptions, deductions and net pay. Each result goes into the Total
' of a concept found by its code in the shared concept collection. Several methods read totals
' that others write, so the caller must run DINCAP before PIMSP, and PERC and DEDU before either
' CHEQ method. Rates and factors come from the global tables dbPORCIMSS, gdtREgPATRONALES and
' dbTIPOSINTEGRACION and from gPARAMS02. Every method catches its own exceptions, shows them in a
' message box and returns Nothing, so a failure leaves the totals as written up to that point.
Option Explicit On

Imports ConsoftCore.v5._2._5._2
Imports LORVAVEX.ESPIRIT.INVERT.FORMULAS.FUNCIONES_GLOBALES_SQL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.OleDb
Imports System.Data
Imports System.Windows.Forms
Imports ConsoftLogic.v5._2._5._2
Imports System.Math
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic


Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO


    ''' <summary>
    ''' Counts the worker's absences of type 'PE' that fall within the period's dates and stores
    ''' that count in DPE. The annual, balance and overtime arguments are accepted but not read
    ''' here.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mTRABAJADOR
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPER As CLS_PERIODO = mPERIODO

                Dim dtAUSENCIAS As DataTable = .GetAusentismos

                Dim Condicion As String

                Dim aNumAusentismos As Integer

                ' With no absence table the count keeps its default 0, so DPE is set to 0 rather
                ' than left untouched.
                If Not dtAUSENCIAS Is Nothing Then

                    ' DataTable.Select expressions take date literals between # signs in
                    ' month/day/year order, which is why both dates are formatted as MM/dd/yyyy.
                    ' Both bounds are inclusive: for a period from the 1st to the 15th with PE
                    ' rows dated the 3rd and the 20th, the count is 1.
                    Condicion = _
                        "(fecha_ausentismo>=#" & _
                        Format(oPER.FechaInicial, "MM/dd/yyyy") & _
                        "#) AND (fecha_ausentismo<=#" & _
                        Format(oPER.FechaFinal, "MM/dd/yyyy") & _
                        "#) AND (tipo_ausentismo IN ('PE'))"

                    aNumAusentismos = dtAUSENCIAS.Select(Condicion).Length

                End If

                oCON("DPE").Total = aNumAusentismos

            End With

        Catch ex As Exception

            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC unchanged.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


check:      Try
            With mTRABAJADOR

                mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prefers a captured value. When Cap1 is non-zero or the concept is flagged Capturado, Cap1
    ''' becomes the total, so a capture of 0 with the flag set forces 0 days. Otherwise the worker's
    ''' DiasIncapacidad is used. c_PIMSP reads this total, so this method must run first.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

check:      Try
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

    ''' <summary>
    ''' Builds the employer provision in PIMSP from the newest rate row, the worker's risk
    ''' percentage and day counts derived from DAUS and DINCAP. It also stores two of the summed
    ''' terms on their own in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


check:      Try
            Dim oPER As CLS_PERIODO = mPERIODO
            With mCONCEPTOS



                Dim aSueldoIntegrado As Double
                ' The base is gPARAMS02.UMA_Diario when the concept's AplicaUma is "SI", otherwise
                ' gPARAMS02.SalarioMinimoDf. The terms below use 3 and 25 times this base as
                ' thresholds. For example, a base of 100 gives 300 and 2500.
                aSueldoIntegrado = IIf(mCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SUELDO_MAS_VECES_SMA As Double
                Dim SUELDO_EXC_SMGVDF As Double
                SUELDO_MAS_VECES_SMA = aSueldoIntegrado * 25
                SUELDO_EXC_SMGVDF = aSueldoIntegrado * 3


                Dim gDIAS_DEL_MES As Integer

                gDIAS_DEL_MES = System.DateTime.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))
                ''3/9/2019
                Dim aDiasCorr As Integer = 0

                'a partir de 1/julio/2008

                Dim condicion9 As String

                Dim dtPorc As DataRow
                Dim drPorc() As DataRow

                condicion9 = "FECHA<='" & mPERIODO.FechaFinal & "'"

                ' This uses the newest rate row dated on or before the period's final date.
                ' With no row every rate stays 0 and the provision comes out 0.
                drPorc = dbPORCIMSS.Select(condicion9, "FECHA DESC")

                Dim CFP As Double 'aportacion filiar
                Dim CPP As Double 'apotaciones patronales excedente
                Dim PDP As Double 'aportaciones patronales prestaciones en dinero
                Dim CRPP As Double 'cuotas patronales de invalidez y vida
                Dim IVP As Double 'cuotas obrero patronal de invalidez y vida
                Dim GUARD As Double  'apotaciones patronales para guarderiaypdp
                Dim IVST As Double  'porcentaje apotacion patronal retiro
                Dim CVP As Double 'cesantia y vejez patron
                Dim APINF As Double 'aportacion infonavit

                If drPorc.Length > 0 Then
                    dtPorc = drPorc(0)
                    ' These seven columns are converted directly, so a DBNull in any of them
                    ' throws, and the method ends in the catch without writing any total. Only
                    ' retiro, cvp and APINF fall back to 0.
                    CFP = dtPorc.Item("cfp")
                    CPP = dtPorc.Item("cpp")
                    PDP = dtPorc.Item("pdp")
                    CRPP = dtPorc.Item("crpp")
                    IVP = dtPorc.Item("ivp")
                    GUARD = dtPorc.Item("guard")
                    IVST = dtPorc.Item("ivst")
                    '3/9/2019
                    Dim apl_acru As Double = IIf(Not IsDBNull(dtPorc.Item("retiro")), dtPorc.Item("retiro"), 0)
                    CVP = IIf(Not IsDBNull(dtPorc.Item("cvp")), dtPorc.Item("cvp"), 0)
                    APINF = IIf(Not IsDBNull(dtPorc.Item("APINF")), dtPorc.Item("APINF"), 0)
                End If


                Dim ausentismos As Integer
                Dim reperc_fed_est As Double
                Dim INCAPACIDADES As Integer

                ' ausentismos excludes the incapacity days already counted in DAUS, so subtracting
                ' INCAPACIDADES + ausentismos below takes off DAUS exactly once. For example, DAUS
                ' 3 and DINCAP 2 give ausentismos 1 and INCAPACIDADES 2.
                ausentismos = .Item("DAUS").Total - .Item("DINCAP").Total
                INCAPACIDADES = .Item("DINCAP").Total

                Dim drRiesgos() As DataRow
                Dim dtRiesgos As DataRow

                ' Takes RIESGO_TRABAJO from the first employer-registration row for the worker's
                ' key. With no row, the risk term crpp_p becomes 0.
                drRiesgos = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

                If drRiesgos.Length > 0 Then
                    dtRiesgos = drRiesgos(0)
                    reperc_fed_est = dtRiesgos.Item("RIESGO_TRABAJO")
                Else
                    reperc_fed_est = 0
                End If


                Dim cff As Double
                Dim caf_p As Double
                Dim cpp_p As Double
                Dim apdp_gyp As Double
                Dim crpp_p As Double

                Dim pvivp As Double
                Dim acru As Double
                Dim apinfo As Double
                Dim cvp_p As Double

                ' aDiasCorr stays 0 in this method, so every day count is Dias minus either the
                ' incapacity days or all absence days. cff applies its rate to the base value
                ' rather than to the worker's salary.
                cff = aSueldoIntegrado * (oPER.Dias + aDiasCorr - INCAPACIDADES) * (CFP / 100)
                ' caf_p charges CPP only on the part of SueldoIntegrado above 3 times the base.
                ' For example, with base 100, salary 500, Dias 15 and 2 incapacity days, the term
                ' is (500 − 300) × 13 × CPP / 100.
                If mTRABAJADOR.SueldoIntegrado > SUELDO_EXC_SMGVDF Then
                    caf_p = (mTRABAJADOR.SueldoIntegrado - SUELDO_EXC_SMGVDF) * (oPER.Dias + aDiasCorr - INCAPACIDADES) * (CPP / 100)
                Else
                    caf_p = 0
                End If

                cpp_p = mTRABAJADOR.SueldoIntegrado * (oPER.Dias + aDiasCorr - INCAPACIDADES) * (PDP / 100)
                apdp_gyp = mTRABAJADOR.SueldoIntegrado * (oPER.Dias + aDiasCorr - INCAPACIDADES) * (CRPP / 100)
                ' From here on the day count also drops plain absences. With Dias 15, DINCAP 2 and
                ' DAUS 3, crpp_p, acru and the low-salary branches use 12 days, while cff, caf_p,
                ' cpp_p and apdp_gyp use 13.
                crpp_p = mTRABAJADOR.SueldoIntegrado * (oPER.Dias + aDiasCorr - (INCAPACIDADES + ausentismos)) * (reperc_fed_est / 100)
                ' At 25 times the base or more, the pvivp and cvp_p terms use the base times IVST
                ' in place of the salary, so they stop growing with SueldoIntegrado.
                If mTRABAJADOR.SueldoIntegrado >= SUELDO_MAS_VECES_SMA Then
                    pvivp = aSueldoIntegrado * IVST * (oPER.Dias - (INCAPACIDADES + ausentismos)) * (IVP / 100)
                Else
                    pvivp = mTRABAJADOR.SueldoIntegrado * (oPER.Dias + aDiasCorr - (INCAPACIDADES + ausentismos)) * (IVP / 100)
                End If
                acru = mTRABAJADOR.SueldoIntegrado * (oPER.Dias + aDiasCorr - (INCAPACIDADES + ausentismos)) * (GUARD / 100)

                If mTRABAJADOR.SueldoIntegrado >= SUELDO_MAS_VECES_SMA Then
                    cvp_p = aSueldoIntegrado * IVST * (oPER.Dias + aDiasCorr - (INCAPACIDADES + ausentismos)) * (CVP / 100)
                    apinfo = aSueldoIntegrado * (.Item("DNOM").Total + .Item("DPEND").Total) * (APINF / 100)
                Else
                    cvp_p = mTRABAJADOR.SueldoIntegrado * (oPER.Dias + aDiasCorr - (INCAPACIDADES + ausentismos)) * (CVP / 100)
                    apinfo = mTRABAJADOR.SueldoIntegrado * (.Item("DNOM").Total + .Item("DPEND").Total) * (APINF / 100)
                End If

                ' PIMSP receives the sum of eight terms, and that sum includes the two terms
                ' written here to PROIV and PROCV.
                .Item("PROIV").Total = pvivp
                .Item("PROCV").Total = cvp_p

                .Item("PIMSP").Total = cff + caf_p + cpp_p + apdp_gyp + crpp_p + pvivp + acru + cvp_p

            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes PINFP as 5% of SueldoIntegrado over the period's days plus the correction day minus
    ''' DAUS. For example, salary 400, Dias 15, a correction day of 1 and DAUS 2 give 400 × 14 ×
    ''' 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


check:      Try
            With mTRABAJADOR
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oPER As CLS_PERIODO = mPERIODO

                Dim gDIAS_DEL_MES As Integer


                gDIAS_DEL_MES = System.DateTime.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))
                ''3/9/2019
                Dim aDiasCorr As Integer = 0

                ' The correction day is added only when all five tests hold: the period starts in
                ' a 31-day month, its Categoria begins with "Q", IsMesFin is true, the worker type
                ' begins with "C", and gPARAMS02.PagoConfianza is set. The same rule appears in
                ' AGUI, PVAC and SAR. VB's And evaluates every operand, so a Nothing
                ' TipoTrabajador throws at Trim even when an earlier test is false.
                If gDIAS_DEL_MES = 31 And Mid(oPER.Categoria, 1, 1) = "Q" _
                And oPER.IsMesFin And Mid(.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    aDiasCorr = 1
                End If


                With oCON
                    Dim DAU As Integer
                    Dim INFon_P As Double
                    DAU = .Item("DAUS").Total
                    INFon_P = mTRABAJADOR.SueldoIntegrado * (oPER.Dias + aDiasCorr - DAU) * 0.05
                    .Item("PINFP").Total = INFon_P

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Prorates the yearly dias_aguinaldo from the worker's factor row over DNOM plus DPEND days at
    ''' SueldoDiario, and writes the result to PROAG.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

check:      Try

            Dim adias_aguinaldo As Double

            With mCONCEPTOS
                Dim antiguedad As Integer

                ' Seniority here is the number of calendar-year boundaries crossed between
                ' FechaIngreso and FechaFinal, plus one, rather than the AniosCumplidos count used
                ' by the next methods. For example, a worker hired in December and evaluated the
                ' following January gets 2.
                antiguedad = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)

                Dim condicion As String
                Dim drIntegracion As DataRow
                Dim drdbTIPOSINTEGRACION() As DataRow

                ' The row must match the trimmed worker type as CLAVE_FACTOR and the seniority
                ' compared as text. With no match the amount stays 0, and PROAG is set to 0.
                condicion = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'"

                drdbTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select(condicion)

                If drdbTIPOSINTEGRACION.Length > 0 Then
                    drIntegracion = drdbTIPOSINTEGRACION(0)
                    ' For example, 15 days per year, DNOM 15, DPEND 0 and SueldoDiario 200 give 15
                    ' / 365 × 15 × 200 ≈ 123.29. The / operator yields a Double, so the fraction
                    ' is not truncated.
                    adias_aguinaldo = CInt(drIntegracion.Item("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
                End If

                .Item("PROAG").Total = adias_aguinaldo


            End With

        Catch ex As Exception

            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Uses the same proration as PROAG but writes to AGUI. Seniority comes from AniosCumplidos
    ''' plus one, and the correction day is added to the day count.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, _
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

check:      Try
            Dim adias_aguinaldo As Double

            With mCONCEPTOS
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPER As CLS_PERIODO = mPERIODO


                Dim gDIAS_DEL_MES As Integer

                Dim aDiasCorr As Integer = 0

                gDIAS_DEL_MES = System.DateTime.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))
                If gDIAS_DEL_MES = 31 And Mid(oPER.Categoria, 1, 1) = "Q" _
                And oPER.IsMesFin And Mid(oTRA.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                    aDiasCorr = 1
                End If


                Dim antiguedad As Integer

                antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim condicion As String
                Dim drIntegracion As DataRow
                Dim drdbTIPOSINTEGRACION() As DataRow

                condicion = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'"

                drdbTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select(condicion)

                If drdbTIPOSINTEGRACION.Length > 0 Then
                    drIntegracion = drdbTIPOSINTEGRACION(0)
                    ' With the same figures as PROAG plus a correction day: 15 / 365 × 16 × 200 ≈
                    ' 131.51.
                    adias_aguinaldo = CInt(drIntegracion.Item("dias_aguinaldo")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + aDiasCorr) * mTRABAJADOR.SueldoDiario
                End If

                .Item("AGUI").Total = adias_aguinaldo


            End With

        Catch ex As Exception

            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Prorates the yearly dias_vacaciones from the worker's factor row over DNOM plus DPEND plus
    ''' the correction day at SueldoDiario, and stores the result in PVAC. With no matching row,
    ''' PVAC is set to 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

check:      Try
            Dim dias_vacaciones As Double

            With mCONCEPTOS
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPER As CLS_PERIODO = mPERIODO

                Dim gDIAS_DEL_MES As Integer


                gDIAS_DEL_MES = System.DateTime.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))
                ''3/9/2019
                Dim aDiasCorr As Integer = 0

                If gDIAS_DEL_MES = 31 And Mid(oPER.Categoria, 1, 1) = "Q" _
                And oPER.IsMesFin And Mid(oTRA.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                    aDiasCorr = 1

                End If

                Dim antiguedad As Integer

                antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim condicion As String
                Dim drIntegracion As DataRow
                Dim drdbTIPOSINTEGRACION() As DataRow

                condicion = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'"

                drdbTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select(condicion)

                If drdbTIPOSINTEGRACION.Length > 0 Then
                    drIntegracion = drdbTIPOSINTEGRACION(0)
                    ' For example, 12 vacation days per year, DNOM 15, DPEND 0, no correction day
                    ' and SueldoDiario 200 give 12 / 365 × 15 × 200 ≈ 98.63.
                    dias_vacaciones = CInt(drIntegracion.Item("dias_vacaciones")) / 365 * (.Item("DNOM").Total + .Item("DPEND").Total + aDiasCorr) * mTRABAJADOR.SueldoDiario

                End If
                .Item("PVAC").Total = dias_vacaciones

            End With

        Catch ex As Exception

            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Applies the row's porcentaje_prima to the prorated vacation amount and stores the result in
    ''' PROPV. No correction day is added here, and with no matching row PROPV is set to 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

check:      Try
            Dim prima_vacaciones As Double

            With mCONCEPTOS


                Dim antiguedad As Integer

                antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                Dim condicion As String
                Dim drIntegracion As DataRow
                Dim drdbTIPOSINTEGRACION() As DataRow

                condicion = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'"

                drdbTIPOSINTEGRACION = dbTIPOSINTEGRACION.Select(condicion)

                If drdbTIPOSINTEGRACION.Length > 0 Then
                    drIntegracion = drdbTIPOSINTEGRACION(0)
                    ' dias_vacaciones is an Integer here, so a fractional value in the row is
                    ' rounded on assignment.
                    Dim dias_vacaciones As Integer
                    Dim porcentaje_prima As Double

                    dias_vacaciones = drIntegracion.Item("dias_vacaciones")
                    porcentaje_prima = drIntegracion.Item("porcentaje_prima")
                    ' For example, 12 days, 25 percent, DNOM 15, DPEND 0 and SueldoDiario 200 give
                    ' 12 / 365 × 15 × 200 × 0.25 ≈ 24.66.
                    prima_vacaciones = (dias_vacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (porcentaje_prima / 100)

                End If
                .Item("PROPV").Total = prima_vacaciones

            End With

        Catch ex As Exception

            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes SAR as 2% of SueldoIntegrado over the period's days plus the correction day minus
    ''' DAUS. For example, 400 × (15 + 1 − 2) × 0.02 = 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


check:
        Try

            With mCONCEPTOS
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPER As CLS_PERIODO = mPERIODO

                Dim SAR As Double 'aportaciones obrero patronal al sar

                Dim gDIAS_DEL_MES As Integer

                gDIAS_DEL_MES = System.DateTime.DaysInMonth(Year(oPER.FechaInicial), Month(oPER.FechaInicial))
                ''3/9/2019
                Dim aDiasCorr As Integer = 0

                If gDIAS_DEL_MES = 31 And Mid(oPER.Categoria, 1, 1) = "Q" _
                And oPER.IsMesFin And Mid(oTRA.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    aDiasCorr = 1
                End If


                'cambios 1/9/2009

                Dim ausentismos As Integer

                ausentismos = .Item("DAUS").Total

                SAR = mTRABAJADOR.SueldoIntegrado * (oPER.Dias + aDiasCorr - ausentismos) * (2 / 100)
                .Item("SAR").Total = SAR


            End With

        Catch ex As Exception

            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type "SAB" in company "003" and branch
    ''' "043". For anyone else AYDE is not touched, so it keeps any earlier value.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            With mCONCEPTOS
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR

                With oTRA

                    If .Activo Then
                        If .TipoTrabajador.Trim = "SAB" Then
                            If .ClaveCompania.Trim = "003" And .ClaveSucursal.Trim = "043" Then
                                oCON("AYDE").Total = 210
                            End If
                        End If
                    End If

                End With

            End With

        Catch ex As Exception

            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try


    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
check:
        Try
            With mCONCEPTOS

                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


                ' Both totals are reset first so that running the method again does not add onto
                ' the previous sums.
                oCON("PERC").Total = 0
                oCON("NOGR").Total = 0

                Dim oCONCEPTO As CLS_CONCEPTO


                For Each oCONCEPTO In mCONCEPTOS

                    ' A perception adds to PERC only when flagged Totaliza, but adds to NOGR
                    ' whenever its class is AJUSTE, whatever Totaliza says. One concept can
                    ' therefore count in both.
                    If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Totaliza Then
                        oCON("PERC").Total += oCONCEPTO.Total
                    End If

                    If oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                        oCON("NOGR").Total += oCONCEPTO.Total
                    End If

                Next


            End With
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets DEDU to 0, then adds the total of every deduction concept ("D") flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                oCON("DEDU").Total = 0

                Dim oCONCEPTO As CLS_CONCEPTO


                For Each oCONCEPTO In mCONCEPTOS

                    If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza Then
                        oCON("DEDU").Total += oCONCEPTO.Total
                    End If

                Next


            End With
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so both must already hold this period's sums.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim NOMELE As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three payment columns are cleared first. TARJETA, CHEQUE and EFECTIVO
                ' (compared upper-cased after trimming) each send the net to exactly one column.
                ' Any other payment type leaves all three at 0.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR

                If UCase(oTRA.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NOMELE
                ElseIf UCase(oTRA.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NOMELE
                ElseIf UCase(oTRA.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NOMELE
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the net pay into the payment columns like c_CHEQ_NOMINA_ELECTRONICA_, and also
    ''' records a negative net through CreaSobreGiro and SGIRO.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim oCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim oTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPER As CLS_PERIODO = mPERIODO

                Dim NOMELE As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' Only when there are deductions does this block call CreaSobreGiro with the
                ' worker key, current sequence, net and period key, and then set SGIRO to the
                ' shortfall. A net of −150 gives SGIRO 150, and a net of 0 or more gives 0. With
                ' DEDU at 0, SGIRO keeps its earlier value.
                If .Item("DEDU").Total <> 0 Then

                    CLS_CONCEPTO.CreaSobreGiro(oTRA.Clave.Trim, _
                                               oPER.SecuenciaActual, _
                                               NOMELE, _
                                               oPER.Clave.Trim)
                    If NOMELE < 0 Then
                        Dim SobreGiro As Double = NOMELE * -1
                        .Item("SGIRO").Total = SobreGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The net goes to the payment column as it is, so a negative net is written there
                ' as a negative amount.
                If UCase(oTRA.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NOMELE
                ElseIf UCase(oTRA.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NOMELE
                ElseIf UCase(oTRA.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NOMELE
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

End Class
