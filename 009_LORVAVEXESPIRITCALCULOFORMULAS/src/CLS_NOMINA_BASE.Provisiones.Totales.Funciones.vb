' Computes one worker's employer provisions and payroll totals for a period. Each formula reads
' and writes Total values in the shared concept collection, keyed by concept code. The provision
' formulas derive day counts from the period (category letter, days, month end) and from the
' worker (integrated or daily salary, hire date, type). They look up rates in the shared tables
' dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION and store each amount under their own code.
' The totaling formulas then sum perceptions and deductions, and the net-pay formula reads PERC
' and DEDU, so it must run after both. Each public formula catches its own exceptions and shows
' the message in a dialog instead of rethrowing, so concepts not yet written keep their earlier
' values.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports CORE.CALCULO.BASE
Imports CORE.CALCULO.BASE.MOD_TABLAS
Imports MODELO.MOD_PROCESOS
Imports CLASES_CALCULADAS = LORVAVEX.ZALBENO.CALCULO.CLASES_CALCULADAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO
    ''' <summary>
    ''' Builds the employer social-security provision as the sum of eight parts, each a daily base
    ''' times a day count times a percentage rate. It also stores the INFONAVIT and RCV parts on
    ''' their own in PROIV and PROCV. Every day count starts from period days plus ChecQna. The
    ''' health parts drop incapacity days, while the risk, INFONAVIT, nursery and RCV parts also
    ''' drop absence days.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The reference daily amount is the UMA when the PIMSP concept has AplicaUma = "SI",
            ' and the minimum wage otherwise. Both caps below are multiples of it: for example,
            ' 100 gives LimS 300 and Lim3S 2500.
            Dim smd As Double = IIf(mCPTS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Lim3S As Double = smd * 25
            Dim LimS As Double = smd * 3
            ' Periods whose category starts with "S" add one day to every day base below.
            Dim ChecQna As Integer = IIf(Mid(mPER.Categoria, 1, 1) = "S", 1, 0)
            Dim iDiasPeriodo As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            ' Stays 0 in this formula, so the 31st-day extra that other provisions apply has no
            ' effect here.
            Dim DiasPago31 As Integer = 0
            ' Rows dated up to now are sorted newest first, so dr(0) is the rate set currently in
            ' force. If no row matches, every rate stays 0 and the provision comes out 0.
            Dim dr As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            Dim Row As DataRow

            Dim txEmpleadoEyMC As Double
            Dim txEmpleadoEyMS As Double
            Dim IMSS As Double
            Dim SAR As Double
            Dim INFONAVIT As Double
            Dim PATRONAL As Double
            Dim TotalRcv As Double
            Dim PRction As Double
            Dim Guarderia As Double
            Dim ExcAdicional As Double
            Dim RebaMes As Double

            If dr.Length > 0 Then
                Row = dr(0)
                txEmpleadoEyMC = Row.Item("cfp")
                txEmpleadoEyMS = Row.Item("cpp")
                IMSS = Row.Item("pdp")
                SAR = Row.Item("crpp")
                INFONAVIT = Row.Item("ivp")
                Guarderia = Row.Item("guard")
                PRction = Row.Item("ivst")
                ' These three columns fall back to 0 when null. The other columns are converted
                ' directly, so a null in one of them raises and aborts the formula.
                RebaMes = IIf(Not IsDBNull(Row.Item("retiro")), Row.Item("retiro"), 0)
                TotalRcv = IIf(Not IsDBNull(Row.Item("cvp")), Row.Item("cvp"), 0)
                ExcAdicional = IIf(Not IsDBNull(Row.Item("APINF")), Row.Item("APINF"), 0)

            End If

            ' Incapacity is taken out of absence because the bases below subtract DiasIncapa and
            ' DiasAusentismo together. For example, DAUS 3 and DINCAP 2 give 1, so those bases
            ' drop 3 days in all.
            Dim DiasAusentismo As Int32 = mCPTS.Item("DAUS").Total - mCPTS.Item("DINCAP").Total
            Dim DiasIncapa As Int32 = mCPTS.Item("DINCAP").Total
            ' The work-risk percentage comes from the worker's first employer-registration row. A
            ' worker with no row gets 0 and adds nothing to the risk part.
            Dim drEMP As DataRow() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            Dim RiesgoTrabajo As Double
            If drEMP.Length > 0 Then
                Row = drEMP(0)
                RiesgoTrabajo = Row.Item("RIESGO_TRABAJO")
            Else
                RiesgoTrabajo = 0
            End If

            ' This fixed health part is charged on the reference amount, not the salary. For
            ' example, smd 100, Dias 15, ChecQna 0, DiasIncapa 2 and cfp 20 give 100 × 13 × 0.20 =
            ' 260.
            Dim impPtronal As Double = smd * ((mPER.Dias + ChecQna + DiasPago31) - DiasIncapa) * (txEmpleadoEyMC / 100)
            Dim impEYMS As Double
            ' The surplus part applies only to salary above 3 × smd. For example, smd 100 and
            ' SueldoIntegrado 400 give 100 × 13 days × cpp/100.
            If mTRABAJADOR.SueldoIntegrado > LimS Then
                impEYMS = (mTRABAJADOR.SueldoIntegrado - LimS) * ((mPER.Dias + ChecQna + DiasPago31) - DiasIncapa) * (txEmpleadoEyMS / 100)
            Else
                impEYMS = 0
            End If
            Dim impIMSS As Double
            impIMSS = mTRABAJADOR.SueldoIntegrado * ((mPER.Dias + ChecQna + DiasPago31) - DiasIncapa) * (IMSS / 100)
            Dim impSAR As Double = mTRABAJADOR.SueldoIntegrado * ((mPER.Dias + ChecQna + DiasPago31) - DiasIncapa) * (SAR / 100)
            ' From here on the day base also removes absence days. With the numbers above and
            ' DiasAusentismo 1, it is 15 - 3 = 12.
            Dim impRiesgo As Double = mTRABAJADOR.SueldoIntegrado * ((mPER.Dias + ChecQna + DiasPago31) - ((DiasIncapa + DiasAusentismo))) * (RiesgoTrabajo / 100)
            Dim impINFONAVIT As Double
            ' At or above 25 × smd, the base becomes smd × PRction instead of the salary. For
            ' example, with smd 100 every salary from 2500 up gets the same base.
            If mTRABAJADOR.SueldoIntegrado >= Lim3S Then
                impINFONAVIT = smd * PRction * ((mPER.Dias + ChecQna) - ((DiasIncapa + DiasAusentismo))) * (INFONAVIT / 100)
            Else
                impINFONAVIT = mTRABAJADOR.SueldoIntegrado * ((mPER.Dias + ChecQna + DiasPago31) - ((DiasIncapa + DiasAusentismo))) * (INFONAVIT / 100)
            End If

            Dim impGuardEstan As Double = mTRABAJADOR.SueldoIntegrado * ((mPER.Dias + ChecQna + DiasPago31) - (DiasIncapa + DiasAusentismo)) * (Guarderia / 100)


            Dim ImpSueldoBase As Double
            ' The RCV part uses the same 25 × smd cap as the INFONAVIT part.
            If mTRABAJADOR.SueldoIntegrado >= Lim3S Then
                ImpSueldoBase = smd * PRction * ((mPER.Dias + ChecQna + DiasPago31) - (DiasIncapa + DiasAusentismo)) * (TotalRcv / 100)
                Dim sueldoNormal As Double = mCPTS.Item("DNOM").Total
                Dim sueldoEspecial As Double = mCPTS.Item("SEPD").Total
                Dim sueldoNormalEsp As Double = mCPTS.Item("DPEND").Total
                Dim AplicaRebaMes As Double = ExcAdicional / 100
            Else
                ImpSueldoBase = mTRABAJADOR.SueldoIntegrado * ((mPER.Dias + ChecQna + DiasPago31) - (DiasIncapa + DiasAusentismo)) * (TotalRcv / 100)
                Dim sueldoNormal As Double = mTRABAJADOR.SueldoIntegrado
                Dim sueldoEspecial As Double = mCPTS.Item("DNOM").Total
                Dim sueldoNormalEsp As Double = mCPTS.Item("SEPD").Total
                Dim sueldoEspecial2 As Double = mCPTS.Item("DPEND").Total
                Dim AplicaRebaMes As Double = ExcAdicional / 100
            End If

            ' The INFONAVIT and RCV parts go on their own codes and are also counted in the PIMSP
            ' total below.
            mCPTS.Item("PROIV").Total = impINFONAVIT
            mCPTS.Item("PROCV").Total = ImpSueldoBase

            mCPTS.Item("PIMSP").Total = impPtronal + impEYMS + impIMSS + impSAR + impRiesgo + impINFONAVIT + impGuardEstan + ImpSueldoBase
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INFONAVIT provision at a flat 5% of integrated salary, over period days plus the extra days,
    ''' minus all absence (DAUS, incapacity included). For example, salary 500, 15 days and a
    ''' qualifying 31-day month end with DAUS 1 give 500 × (15 + 0 + 1 - 1) × 0.05 = 375.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The nested With blocks change nothing, since every member is qualified by its
            ' variable.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim ChecQna As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
                        Dim iDias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim DiasPago31 As Integer = 0

                        ' One extra day is paid only when all of these hold: the start date's
                        ' month has 31 days, the category starts with "Q", the period closes the
                        ' month, the trimmed worker type starts with "C", and PagoConfianza is on.
                        ' The aguinaldo, vacation and SAR provisions repeat this test.
                        If iDias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            DiasPago31 = 1
                        End If
                        Dim DiasAusentismo As Int32 = mCONCEPTOS.Item("DAUS").Total

                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * ((mPERIODO.Dias + ChecQna + DiasPago31) - (DiasAusentismo)) * 0.05

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Year-end bonus provision. The yearly bonus days for the worker's type and seniority are
    ''' spread per day, then multiplied by days paid (DNOM + SEPD + DPEND plus the 31st-day extra)
    ''' and by the daily salary.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ChecQna As Integer = IIf(Mid(mPER.Categoria, 1, 1) = "S", 1, 0)
            Dim iDiasPeriodo As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim DiasPago31 As Integer = 0

            If iDiasPeriodo = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasPago31 = 1
            End If

            Dim R As DataRow()
            Dim VP As Double

            Dim Antiguedad As Integer
            ' Seniority counts completed years of service, plus one. A worker hired in December
            ' with a period ending the next January gets 1. The other provisions compute it the
            ' same way.
            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Rows are matched on the trimmed worker type and on the seniority value, both
            ' compared as text.
            R = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

            If R.Length > 0 Then
                ' For example, 15 bonus days, 15 days paid and SueldoDiario 365 give 15/365 × 15 ×
                ' 365 = 225.
                VP = (CInt(R(0).Item("dias_aguinaldo")) / 365) * (mCPTS.Item("DNOM").Total() + mCPTS.Item("SEPD").Total() + mCPTS.Item("DPEND").Total() + DiasPago31) * mTRABAJADOR.SueldoDiario
            End If

            ' AGUI is written even when no row matched, so a missing row sets it to 0.
            mCPTS.Item("AGUI").Total = VP

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision, computed like the year-end bonus one but from dias_vacaciones. For
    ''' example, 12 days, 15 days paid and SueldoDiario 365 give 180.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ChecQna As Integer = IIf(Mid(mPER.Categoria, 1, 1) = "S", 1, 0)
            Dim iDiasPeriodo As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim DiasPago31 As Integer = 0

            If iDiasPeriodo = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasPago31 = 1
            End If


            Dim R As DataRow()
            Dim VP As Double

            Dim Antiguedad As Integer
            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            R = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

            If R.Length > 0 Then
                VP = (CInt(R(0).Item("dias_vacaciones")) / 365) * (mCPTS.Item("DNOM").Total() + mCPTS.Item("SEPD").Total() + mCPTS.Item("DPEND").Total() + DiasPago31) * mTRABAJADOR.SueldoDiario
            End If

            ' As in the year-end bonus provision, no matching row writes 0.
            mCPTS.Item("PVAC").Total = VP

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SAR provision at a flat 2% of integrated salary; unlike the INFONAVIT one, its day base has
    ''' no ChecQna extra. For example, salary 500, 15 days, DAUS 1 and no 31st-day extra give 500 ×
    ''' 14 × 0.02 = 140.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim iDiasPeriodo As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim DiasPago31 As Integer = 0

            If iDiasPeriodo = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasPago31 = 1
            End If

            Dim DiasAusentismo As Int32 = mCPTS.Item("DAUS").Total
            Dim ProvisionSAR As Double = mTRABAJADOR.SueldoIntegrado * ((mPER.Dias + DiasPago31) - (DiasAusentismo)) * 0.02 ' sar
            mCPTS.Item("SAR").Total = ProvisionSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation-premium provision: the vacation amount scaled by porcentaje_prima, with no 31st-day
    ''' extra. For example, 12 days, 15 days paid, SueldoDiario 365 and a premium of 25 give 12/365
    ''' × 15 × 365 × 0.25 = 45.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim ChecQna As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim R As DataRow()
            Dim VP As Double
            Dim VPPB As Double
            Dim Antiguedad As Integer
            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            R = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

            If R.Length > 0 Then
                ' A null in either column makes the conversion raise, which aborts the formula and
                ' leaves PROPV as it was.
                Dim DiasVacac As Integer = R(0).Item("dias_vacaciones")
                Dim PorcPremio As Double = R(0).Item("porcentaje_prima")
                VPPB = (DiasVacac / 365) * (mCPTS.Item("DNOM").Total + mCPTS.Item("SEPD").Total + mCPTS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcPremio / 100)
            End If

            mCPTS.Item("PROPV").Total = VPPB
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds three bases over the whole collection. 2%SN is the payroll-tax amount and B2%N its
    ''' base, both from listed perception codes; BIETU comes from codes in the IETU list. All three
    ''' are zeroed first so repeated runs do not pile up.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            Dim mItem As CLS_CONCEPTO
            For Each mItem In mCONCEPTOS
                ' Each code is matched whole, as ",key," in Conceptos2pSn with a leading comma and
                ' spaces stripped.
                Dim Clave As String = mItem.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Clave) And mItem.TipoConcepto.Trim = "P" And mItem.Total <> 0 And mItem.Totaliza Then
                    ' For example, a listed perception of 1000 with a factor of 0.02 adds 20 to
                    ' 2%SN and 1000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += (mItem.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += mItem.Total
                End If
                ' Codes are matched whole against the comma-separated list, with no type, Totaliza
                ' or zero filter.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mItem.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += mItem.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes and rebuilds PERC from every totaling perception. NOGR is rebuilt from every
    ''' perception of class AJUSTE, whether or not it totals, so one concept can feed both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mItem As CLS_CONCEPTO
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each mItem In mCONCEPTOS
                If mItem.TipoConcepto.Trim = "P" And mItem.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += mItem.Total
                End If
                If mItem.TipoConcepto.Trim = "P" And mItem.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mItem.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes and rebuilds DEDU as the sum of every deduction flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mItem As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mItem In mCONCEPTOS
                If mItem.TipoConcepto.Trim = "D" And mItem.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mItem.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay is PERC minus DEDU, so the perception and deduction totals must be computed first.
    ''' The net goes to at most one payment concept, chosen by the worker's payment type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCPTS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim Sueldo As Double = mCPTS.Item("PERC").Total - mCPTS.Item("DEDU").Total
            ' Overdraft handling runs only when there are deductions. CreaSobreGiro receives the
            ' net, and SGIRO holds any shortfall as a positive amount: PERC 800 and DEDU 1000 give
            ' SGIRO 200. With no deductions, SGIRO keeps its earlier value.
            If mCPTS.Item("DEDU").Total <> 0 Then
                Call CLS_CONCEPTO.CreaSobreGiro(mTRAB.Clave.Trim, mPER.SecuenciaActual, Sueldo, mPER.Clave.Trim)
                If Sueldo < 0 Then
                    Dim sobregiro = (Sueldo * -1)
                    mCPTS.Item("SGIRO").Total = sobregiro
                Else
                    mCPTS.Item("SGIRO").Total = 0
                End If
            End If
            ' A captured SGIRO overrides the computed one with Cap1. The net paid below is not
            ' reduced by SGIRO.
            If mCPTS.Item("SGIRO").Capturado = True Then
                mCPTS.Item("SGIRO").Total = mCPTS.Item("SGIRO").Cap1
            End If
            ' All three payment outputs are cleared first. A payment type other than TARJETA,
            ' CHEQUE or EFECTIVO (trimmed, case-insensitive) therefore leaves net pay in none of
            ' them.
            mCPTS.Item("CHEQ").Total = 0
            mCPTS.Item("TOTA").Total = 0
            mCPTS.Item("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCPTS.Item("TARJ").Total = Sueldo
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCPTS.Item("CHEQ").Total = Sueldo
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCPTS.Item("TOTA").Total = Sueldo
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Clears the three payment outputs, so no card, check or cash amount is paid for the period.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("CHEQ").Total = 0
            mCONCEPTOS.Item("TOTA").Total = 0
            mCONCEPTOS.Item("TARJ").Total = 0
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds one concept's taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 for Reglamento
    ''' 80, 86 or 79; any other code adds nothing. For example, Total 1000 and Exento 300 add 700.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills zero-valued perceptions from captured amounts, taking the first nonzero of Cap1, Cap2
    ''' and Cap3. It then resets the tax split: Exento becomes 0, and Gravado becomes the whole
    ''' Total for class NORMAL.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mCON As CLS_CONCEPTO
            For Each mCON In mCONCEPTOS
                ' Perceptions that already have a Total are skipped entirely. Uncaptured zero
                ' perceptions still get Exento and Gravado reset to 0.
                If mCON.TipoConcepto.Trim.ToUpper = "P" And mCON.Total = 0 Then
                    If mCON.Capturado Then
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = 0
                        End If
                    End If
                    mCON.Exento = 0
                    ' Only class NORMAL, compared exactly without trimming, is fully taxable;
                    ' every other class gets Gravado 0.
                    mCON.Gravado = IIf(mCON.ClaseCon = "NORMAL", mCON.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
