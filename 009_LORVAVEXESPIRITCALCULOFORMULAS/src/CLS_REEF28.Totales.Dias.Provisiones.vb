' Computes per-period payroll day counts, the split of concept 49 into exempt and taxed parts,
' employer provisions, and the PERC/NOGR sums for one worker. All results are written to entries
' of the shared concept collection, looked up by code; mostly Total, and in places Cap1, Exento or
' Gravado. The day methods fill DVAC, DPXP, DINCAP, DAUS, DPE and DDESC. c_DVIG_DiasTrabajados
' subtracts DVAC, DPXP and DINCAP from the worker's days worked, so those three must run first.
' The 49 split and the provisions then read DVIG, DVAC, DPEND, DAUS and DINCAP, along with rate
' tables held in shared DataTables and gPARAMS02. Only the IMSS provision rethrows; every other
' method shows an exception in a message box and returns, leaving any totals it had already
' written.
Option Strict Off
Option Explicit On
Imports MinetraLogic
Imports MinetraCore


Partial Public Class CLS_REEF28
    Implements I_FORMULARIO

#Region "PREVISION SOCIAL"
    ''''*****************************************************************************************************************************************************************
    ''''PREVISION SOCIAL
    ''''*****************************************************************************************************************************************************************
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim r As Double
                Dim dias As Integer
                ' The paid days are DVIG + DVAC + DPEND, so those three totals must already be
                ' computed.
                dias = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                Dim campo As Object
                Dim Tope As Double
                ' The daily base is UMA_Diario when concept 49 has AplicaUma set to "SI", and
                ' SalarioMinimoDf otherwise; the cap is that base times the days. Example: a base
                ' of 100.40 over 15 days gives 1506.
                Tope = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * dias
                ' The cap is cut to a whole amount, not rounded. Example: 1506.75 becomes 1506.
                Tope = Decimal.Truncate(Tope)

                ' Each concept listed in ConceptosPrevisionSocial is added onto the existing total
                ' of 49, so any amount already in 49 is kept and grows. Running this method twice
                ' in one calculation adds the list a second time.
                For Each campo In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(campo).Total
                Next

                ' The exempt part is the total of 49, capped at Tope. Example: a total of 1800
                ' against a cap of 1506 gives 1506 exempt; a total of 1200 is fully exempt.
                r = IIf(.Item("49").Total <= Tope, .Item("49").Total, Tope)

                ' The exempt part goes to EX49 and is accumulated into EXEN. Only the excess over
                ' the cap is added to PGR1. Continuing the example, EXEN rises by 1506 and PGR1 by
                ' 294.
                .Item("EX49").Total = r
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += .Item("49").Total - .Item("EX49").Total
                ' Exento and Gravado on concept 49 mirror the same split, so Exento + Gravado
                ' always equals Total.
                .Item("49").Exento = r
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DIAS"

    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim dias As Integer

                    ' A captured value is used only when Cap1 is nonzero. A captured zero leaves
                    ' the existing DVAC total untouched, and so does a worker with zero or fewer
                    ' vacation days.
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        End If
                    Else

                        dias = mTRABAJADOR.DiasVacaciones
                        If dias > 0 Then
                            .Item("DVAC").Total = dias
                        End If

                    End If


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        Dim Query As String
                        Dim fechaI As Date
                        Dim fechaf As Date
                        ' A captured value wins outright; the table count below is skipped.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Exit Function
                        End If
                        ' When TipoCorteAusentismo is "A", the period's cut-off dates set the
                        ' range; any other value uses the period's own dates.
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            fechaI = mPERIODO.FechaCorteInicial
                            fechaf = mPERIODO.FechaCorteFinal
                        Else
                            fechaI = mPERIODO.FechaInicial
                            fechaf = mPERIODO.FechaFinal
                        End If
                        ' If the worker's last movement falls inside the range, counting starts on
                        ' that movement date instead, so earlier rows are skipped. Example: a
                        ' range from day 1 to day 15 with the last movement on day 10 counts only
                        ' rows from day 10 to day 15.
                        If mTRABAJADOR.FechaUltimoMov >= fechaI And mTRABAJADOR.FechaUltimoMov <= fechaf Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' The filter matches the worker key, an fha194 date inside the range
                        ' (formatted dd/MM/yyyy) and type PP.
                        Query = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(fechaf, "dd/MM/yyyy") & "') and (tipo ='" & "PP" & "')"
                        ' Each matching row counts as one day, so the result is the number of rows
                        ' rather than a sum of any column.
                        dias = MOD_TABLAS.gdtAUSENTISMOSc.Select(Query).Length
                        ' The count is also written to Cap1, so later readers of Cap1 see the
                        ' computed days and not only a captured figure.
                        mCONCEPTOS.Item("DPXP").Cap1 = dias
                        mCONCEPTOS.Item("DPXP").Total = dias
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTrab As CLS_TRABAJADORc
        Try
            mTrab = mTRABAJADOR
            With mCONCEPTOS
                ' A nonzero Cap1 is used even when the concept is not marked captured. Otherwise
                ' the days worked are reduced by vacation, DPXP and incapacity days, which must
                ' already be filled in.
                If (.Item("DVIG").Cap1 <> 0) Or (.Item("DVIG").Capturado = True) Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    ' Example: 15 days worked minus (3 + 0 + 2) gives 10.
                    .Item("DVIG").Total = mTrab.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total + .Item("DINCAP").Total)
                End If
                ' Negative results are clamped. Example: 2 days worked with 3 vacation days would
                ' give -1, which becomes 0.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' As with DVIG, a nonzero Cap1 alone is enough to override the worker's
                    ' ausentismo figure.
                    If (.Item("DAUS").Cap1 <> 0) Or (.Item("DAUS").Capturado = True) Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCON As CLS_COLLECTION_CONCEPTOS
        Dim mTRA As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim result As System.Data.DataTable
        Dim Q As String
        Dim dias As Integer
        Try
            mTRA = mTRABAJADOR
            mCON = mCONCEPTOS
            mPER = mPERIODO
            ' The PE days come from the worker's own ausentismo table. Unlike DPXP and DINCAP,
            ' this ignores cut-off dates, the last movement date and any captured value.
            result = mTRA.GetAusentismos
            If Not result Is Nothing Then
                ' Dates are written as #MM/dd/yyyy# literals in DataTable filter syntax, and only
                ' type PE rows inside the period are counted.
                Q = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                dias = result.Select(Q).Length
            End If
            ' When GetAusentismos returns Nothing, dias keeps its default of 0, so DPE is still
            ' written as 0.
            mCON.Item("DPE").Total = dias
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' The descanso days are copied straight from the worker, with no captured override.
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim dias As Integer = 0
                        Dim Query As String
                        Dim fechaI As Date
                        Dim fechaf As Date
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                            Exit Function
                        End If

                        ' The cut-type setting is trimmed before comparing with "A"; the DPXP
                        ' method compares its own setting without trimming.
                        If gPARAMS02.TipoCorteIncapacidades.Trim = "A" Then
                            fechaI = mPERIODO.FechaCorteInicial
                            fechaf = mPERIODO.FechaCorteFinal
                        Else
                            fechaI = mPERIODO.FechaInicial
                            fechaf = mPERIODO.FechaFinal
                        End If

                        If mTRABAJADOR.FechaUltimoMov >= fechaI And mTRABAJADOR.FechaUltimoMov <= fechaf Then
                            fechaI = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The filter matches CLAVE_TRABAJADOR, a FECHA range formatted dd/MM/yyyy,
                        ' and type I. Each matching row counts as one day.
                        Query = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(fechaf, "dd/MM/yyyy") & "') and (tipo ='" & "I" & "')"
                        dias = MOD_TABLAS.gdtINCAPACIDADES.Select(Query).Length

                        ' For payroll type "1", the count is capped at 6. Example: 9 matching rows
                        ' give 6; other payroll types keep 9.
                        If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And dias > 6 Then
                            dias = 6
                        End If

                        ' As in DPXP, the count is stored in both Cap1 and Total.
                        mCONCEPTOS.Item("DINCAP").Cap1 = dias
                        mCONCEPTOS.Item("DINCAP").Total = dias
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "PROVISIONES"
    ''''*****************************************************************************************************************************************************************
    ''''PROVISIONES
    ''''*****************************************************************************************************************************************************************
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPer As CLS_PERIODO
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim Tope As Double
            Dim topeInt As Double
            Dim topeInt25 As Double
            Dim result As DataRow()
            Dim registro As DataRow

            Dim CFP As Double
            Dim CPP As Double
            Dim PDM As Double
            Dim CRPP As Double
            Dim RT As Double
            Dim GUARDE As Double
            Dim IVST As Double
            Dim RETIRO As Double
            Dim CVP As Double
            Dim APINF As Double

            Dim iAusentismo As Integer
            Dim iIncapacidades As Integer
            Dim RT_En_Empresa As Double

            Dim cCFP As Double
            Dim cCPP As Double
            Dim cPDM As Double
            Dim cCRPP As Double
            Dim cRT As Double
            Dim cGUARDE As Double
            Dim cIVST As Double

            Dim cRETIRO As Double
            Dim cCVP As Double
            Dim cAPINF As Double

            Dim caCFP As Double
            Dim caCPP As Double

            Dim caPDM As Double
            Dim caCRPP As Double
            Dim caRT As Double
            Dim caGUARDE As Double

            Dim caCVP As Double
            Dim caAPINF As Double

            mPer = mPERIODO
            mCon = mCONCEPTOS

            ' Tope is the daily base, chosen by the AplicaUma flag of PIMSP. topeInt is 25 times
            ' that base and topeInt25 is 3 times it. Example: a base of 100 gives 2500 and 300.
            Tope = IIf(mCon.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            topeInt = Tope * 25
            topeInt25 = Tope * 3

            ' The newest rate row dated on or before the period's final date is used; with no row
            ' every rate stays zero.
            result = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If result.Length > 0 Then
                registro = result(0)
                CFP = registro.Item("cfp")
                CPP = registro.Item("cpp")
                PDM = registro.Item("pdp")
                CRPP = registro.Item("crpp")
                RT = registro.Item("ivp")
                GUARDE = registro.Item("guard")
                IVST = registro.Item("ivst")
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. The other rate columns are
                ' converted directly, so a null in them raises an error.
                RETIRO = IIf(Not IsDBNull(registro.Item("retiro")), registro.Item("retiro"), 0)

                CVP = IIf(Not IsDBNull(registro.Item("cvp")), registro.Item("cvp"), 0)
                APINF = IIf(Not IsDBNull(registro.Item("APINF")), registro.Item("APINF"), 0)

            End If

            ' Ausentismo and incapacity days come from the DAUS and DINCAP totals, so those
            ' methods must run before this one.
            iAusentismo = mCon.Item("DAUS").Total
            iIncapacidades = mCon.Item("DINCAP").Total

            ' The company risk rate is taken from the first registro row for this worker; with no
            ' row it is 0, and cRT becomes 0.
            result = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If result.Length > 0 Then
                registro = result(0)
                RT_En_Empresa = registro.Item("RIESGO_TRABAJO")
            Else
                RT_En_Empresa = 0
            End If

            ' This term uses the daily base, not the worker's salary, over the period days minus
            ' incapacity days. Ausentismo days are not subtracted here.
            cCFP = (Tope * (mPer.Dias - iIncapacidades) * (CFP / 100))


            ' This term applies only to the part of SueldoIntegrado above three times the base.
            ' Example: with a base of 100, a salary of 500, 15 days, 1 incapacity day and a rate
            ' of 1.1, it is (500 - 300) x 14 x 0.011 = 30.8.
            If mTRABAJADOR.SueldoIntegrado > topeInt25 Then
                cCPP = ((mTRABAJADOR.SueldoIntegrado - topeInt25) * (mPer.Dias - iIncapacidades) * (CPP / 100))
            Else
                cCPP = 0
            End If
            cPDM = (mTRABAJADOR.SueldoIntegrado * (mPer.Dias - iIncapacidades) * (PDM / 100))
            cCRPP = (mTRABAJADOR.SueldoIntegrado * (mPer.Dias - iIncapacidades) * (CRPP / 100))

            ' From here on, the day count also drops ausentismo days. Example: 15 days with 1
            ' incapacity day and 2 ausentismo days gives 12.
            cRT = (mTRABAJADOR.SueldoIntegrado * (mPer.Dias - (iIncapacidades + iAusentismo)) * (RT_En_Empresa / 100))

            ' At or above 25 times the base, the salary is replaced by Tope times the ivst value
            ' from the rate row. Below that, the uncapped SueldoIntegrado is used, and the ivp
            ' rate applies in both cases.
            If mTRABAJADOR.SueldoIntegrado >= topeInt Then
                cGUARDE = (Tope * IVST * (mPer.Dias - (iIncapacidades + iAusentismo)) * (RT / 100))
            Else
                cGUARDE = (mTRABAJADOR.SueldoIntegrado * (mPer.Dias - (iIncapacidades + iAusentismo)) * (RT / 100))
            End If

            ' This term uses the guard rate on the full SueldoIntegrado, with no cap.
            caGUARDE = (mTRABAJADOR.SueldoIntegrado * (mPer.Dias - (iIncapacidades + iAusentismo)) * (GUARDE / 100))

            ' The same 25-times threshold caps the cvp base. APINF instead uses the paid days DVIG
            ' + DVAC + DPEND rather than period days.
            If mTRABAJADOR.SueldoIntegrado >= topeInt Then
                caCVP = (Tope * IVST * (mPer.Dias - (iIncapacidades + iAusentismo)) * (CVP / 100))
                caAPINF = (Tope * (mCon.Item("DVIG").Total + mCon.Item("DVAC").Total + mCon.Item("DPEND").Total) * (APINF / 100))
            Else
                caCVP = (mTRABAJADOR.SueldoIntegrado * (mPer.Dias - (iIncapacidades + iAusentismo)) * (CVP / 100))
                caAPINF = (mTRABAJADOR.SueldoIntegrado * (mCon.Item("DVIG").Total + mCon.Item("DVAC").Total + mCon.Item("DPEND").Total) * (APINF / 100))
            End If
            With mCON
                .Item("PROIV").Total = cGUARDE
                .Item("PROCV").Total = caCVP
                ' PROIV and PROCV also receive their own parts, and PIMSP is the sum of eight
                ' terms.
                .Item("PIMSP").Total = cCFP + cCPP + cPDM + cCRPP + cRT + cGUARDE + caGUARDE + caCVP
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
            ' Unlike the other methods here, the exception is rethrown after the message, so the
            ' caller sees the failure.
            Throw
        End Try
    End Function


    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dias As Integer
                dias = .Item("DAUS").Total
                ' 5% of SueldoIntegrado over the period days minus ausentismo days. Example: 400 x
                ' (15 - 1) x 0.05 = 280.
                .Item("PINFP").Total = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias)) * 0.05
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim antiguedad As Integer
            Dim dias As Integer
            Dim diasv As Integer
            Dim diasP As Integer
            Dim result As DataRow()
            Dim registro As DataRow
            Dim resultado As Double
            Dim dias_aguinaldo As Integer

            mCon = mCONCEPTOS
            ' Seniority is the count of calendar-year boundaries between hire and the period end,
            ' plus one. A hire late in one year with a period ending early in the next year counts
            ' as 2, even after a few days.
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The seniority row is matched by the worker type and seniority. With no match,
            ' resultado stays 0 and the total is written as 0.
            result = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If result.Length > 0 Then
                registro = result(0)
                dias_aguinaldo = registro.Item("dias_aguinaldo")
                ' Days are prorated over 365 using paid days and SueldoDiario. Example: 15 / 365 x
                ' 15 x 200 = 123.29.
                resultado = (dias_aguinaldo / 365) * (mCon.Item("DVIG").Total + mCon.Item("DVAC").Total + mCon.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCon.Item("PROAG").Total = resultado
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim antiguedad As Integer
            Dim dias As Integer
            Dim diasv As Integer
            Dim diasP As Integer
            Dim result As DataRow()
            Dim registro As DataRow
            Dim resultado As Double
            Dim dias_aguinaldo As Integer

            mCon = mCONCEPTOS
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            result = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If result.Length > 0 Then
                registro = result(0)
                dias_aguinaldo = registro.Item("dias_aguinaldo")
                resultado = (dias_aguinaldo / 365) * (mCon.Item("DVIG").Total + mCon.Item("DVAC").Total + mCon.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            ' The formula is the same as PROAG above, but the result goes to AGUI, so both
            ' concepts hold the same amount when both run.
            mCon.Item("AGUI").Total = resultado
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim antiguedad As Integer
            Dim dias As Integer
            Dim diasv As Integer
            Dim diasP As Integer
            Dim result As DataRow()
            Dim registro As DataRow
            Dim resultado As Double
            Dim dias_Vacaciones As Integer

            mCon = mCONCEPTOS
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            result = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If result.Length > 0 Then
                registro = result(0)
                dias_Vacaciones = registro.Item("dias_vacaciones")
                ' The same proration uses dias_vacaciones. Example: 12 / 365 x 15 x 200 = 98.63.
                resultado = (dias_Vacaciones / 365) * (mCon.Item("DVIG").Total + mCon.Item("DVAC").Total + mCon.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCon.Item("PVAC").Total = resultado
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS
            Dim antiguedad As Integer
            Dim diasV As Integer
            Dim PrimaVacaciones As Double
            Dim result As DataRow()
            Dim registro As DataRow
            Dim resultado As Double
            Dim dias_Vacaciones As Integer

            mCon = mCONCEPTOS

            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            result = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")

            If result.Length > 0 Then
                registro = result(0)
                dias_Vacaciones = registro.Item("dias_vacaciones")
                PrimaVacaciones = registro.Item("porcentaje_prima")
                ' The vacation proration is then scaled by porcentaje_prima. Example: 98.63 x 25 /
                ' 100 = 24.66.
                resultado = (dias_Vacaciones / 365) * (mCon.Item("DVIG").Total + mCon.Item("DVAC").Total + mCon.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PrimaVacaciones / 100)
            End If

            mCon.Item("PROPV").Total = resultado
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function


    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dias As Integer
                dias = .Item("DAUS").Total
                ' 2% of SueldoIntegrado over the period days minus ausentismo days. Example: 400 x
                ' 14 x 0.02 = 112.
                Dim SAR As Double = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - dias)) * 0.02
                .Item("SAR").Total = SAR
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "OTROS"

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'FORMULA 56
        '*************************************************************************************
        'Esquema Fiscal
        'Suma de la percepciones gravadas y percepciones de ajuste del Neto Gravado
        'Si la clase de concepto es igual a AJUSTE, sumar al NOGR
        '*************************************************************************************
        'TAG PERCEPCIONES
        Try
            Dim conc As CLS_CONCEPTO
            ' Both sums are reset first so they are rebuilt from scratch on every call instead of
            ' accumulating.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            ' Every concept in the collection is scanned, so PERC and NOGR reflect only totals
            ' already computed at the time of the call.
            For Each conc In mCONCEPTOS

                ' A type P concept that is both totalizing and of class AJUSTE is added to both
                ' PERC and NOGR.
                If conc.TipoConcepto.Trim = "P" And conc.Totaliza = True Then
                    mCONCEPTOS.Item("PERC").Total += conc.Total
                End If
                If conc.TipoConcepto.Trim = "P" And conc.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += conc.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
