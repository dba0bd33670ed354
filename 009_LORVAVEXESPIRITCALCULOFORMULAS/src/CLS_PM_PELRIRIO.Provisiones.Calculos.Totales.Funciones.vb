' Computes the employer-side provisions and the closing totals for one worker in one payroll
' period. Each public function takes the worker, the period and the concept collection, and writes
' results into concept Totals looked up by key. They also read the global parameters in gPARAMS02
' and the rate tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION. The provision functions
' add to the running cost total COSO, which none of them resets. PERC and DEDU must be filled
' before the net-pay function runs. Any exception is shown in a message box, and the totals
' already written are kept.
#Region "Imports"

Imports System.Data
Imports System.Data.SqlClient
Imports MinetraCore.v5._2._5._2
Imports Procnasa.v5._2._5._2
Imports System.Windows.Forms
Imports MinetraLogic.v5._2._5._2

#End Region

Partial Public Class CLS_PM_PELRIRIO
    Implements I_FORMULARIO

#Region "IMSS PATRONAL - VACACIONES - PRIMAS - FONACOT - FONDO DE PENSIONES"

#Region "CONCEPTOS DE PROVISIONES"

#Region " PROVISION DEL IMSS O.P."

    ''' <summary>
    ''' The day base is period days, plus one for categories starting with "S", minus incapacity
    ''' days. Riesgo, invalidez, guarderías and afores also subtract absence days. The eight parts
    ''' are written into PROIV, PROCV and PIMSP.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The base wage is the daily UMA when the PIMSP concept is flagged "SI", otherwise the
            ' minimum wage. The two limits below scale from it: with a base of 100 they are 2500
            ' and 300.
            Dim mSALBA As Double = IIf(oConceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mLIMSUPIMSS As Double = mSALBA * 25
            Dim mLIMINFIMSS As Double = mSALBA * 3


            Dim mCFP As Double '0.204
            Dim mCPP As Double '0.0765
            Dim mPDP As Double '0.015
            Dim mCRPP As Double '0.055
            Dim mRT As Double '0
            Dim mIVP As Double '0.0175
            Dim mGUAR As Double '0.01
            Dim mIVST As Double '0.02
            Dim mRETIRO As Double '0.02
            Dim mCVP As Double
            Dim mAPINF As Double 'para el 5%

            Dim mDFalta As Integer
            Dim mDIncap As Integer
            Dim DRow As DataRow()
            Dim dr As DataRow

            'tener cuidado
            Dim mMes As Integer = IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 1, 0)

            Dim mDiasMes As Integer = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))

            Dim mDvac As Integer = 0

            ' The rate row is the most recent one dated on or before the period's end date, so
            ' recalculating an old period uses the rates in force for it. If no row
            ' matches, every rate stays 0 and those components come out 0.
            DRow = dbPORCIMSS.Select("FECHA<='" & oPeriodo.FechaFinal & "'", "FECHA DESC")

            ' Rates are read as percentages and divided by 100 where they are used. Retiro, cvp
            ' and APINF may be null in the table and then default to 0.
            If DRow.Length > 0 Then
                dr = DRow(0)
                mCFP = dr("cfp")
                mCPP = dr("cpp")
                mPDP = dr("pdp")
                mCRPP = dr("crpp")


                mIVP = dr("ivp")
                mGUAR = dr("guard")
                mIVST = dr("ivst")
                mRETIRO = IIf(Not IsDBNull(dr("retiro")), dr("retiro"), 0)
                mCVP = IIf(Not IsDBNull(dr("cvp")), dr("cvp"), 0)
                mAPINF = IIf(Not IsDBNull(dr("APINF")), dr("APINF"), 0)

            End If

            ' DAUS counts all absent days, incapacity included, so subtracting DINCAP leaves the
            ' plain absences. With DAUS 3 and DINCAP 1, mDFalta is 2 and mDIncap is 1.
            mDFalta = oConceptos("DAUS").Total - oConceptos("DINCAP").Total
            mDIncap = oConceptos("DINCAP").Total

            'tener cuidado
            DRow = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            ' The work-risk rate comes from the first employer-registration row for this worker's
            ' key. A worker with no row pays no risk component.
            If DRow.Length > 0 Then
                dr = DRow(0)
                mRT = dr("RIESGO_TRABAJO")
            Else
                mRT = 0
            End If

            Dim mTotImssPat1 As Double
            Dim mTotImssPat2 As Double
            Dim mTotImssPat3 As Double
            Dim mTotImssPat4 As Double
            Dim mTotImssPat5 As Double
            Dim mTotImssPat6 As Double
            Dim mTotImssPat7 As Double
            Dim mTotImssPat8 As Double

            'sm
            mTotImssPat1 = mSALBA * (oPeriodo.Dias + mMes + mDvac - mDIncap) * (mCFP / 100)

            'exedente smge
            If (mTRABAJADOR.SueldoIntegrado > mLIMINFIMSS) Then
                ' Only the part of the integrated wage above three base wages is charged here.
                ' With SDI 500, a base of 100 and 8 days, the charge is (500 − 300) × 8 × mCPP /
                ' 100.
                mTotImssPat2 = (mTRABAJADOR.SueldoIntegrado - mLIMINFIMSS) * (oPeriodo.Dias + mMes + mDvac - mDIncap) * (mCPP / 100)
            Else
                mTotImssPat2 = 0
            End If

            'prestaciones en dinero
            mTotImssPat3 = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + mMes + mDvac - mDIncap) * (mPDP / 100)

            'gastos medicos pensionados
            mTotImssPat4 = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + mMes + mDvac - mDIncap) * (mCRPP / 100)

            'riesgo de trabajo
            mTotImssPat5 = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + mMes + mDvac - (mDIncap + mDFalta)) * (mRT / 100)

            'invalida y vida
            If mTRABAJADOR.SueldoIntegrado >= mLIMSUPIMSS Then
                ' At or above the upper limit, the wage used is the base wage times mIVST rather
                ' than the worker's integrated wage.
                mTotImssPat6 = mSALBA * mIVST * (oPeriodo.Dias + mMes - (mDIncap + mDFalta)) * (mIVP / 100)
            Else
                ' Below the upper limit, the worker's own integrated wage is used over the day
                ' count net of incapacity and absences.
                mTotImssPat6 = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + mMes + mDvac - (mDIncap + mDFalta)) * (mIVP / 100)
            End If

            'guarderias
            mTotImssPat7 = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + mMes + mDvac - (mDIncap + mDFalta)) * (mGUAR / 100)

            'afores
            If mTRABAJADOR.SueldoIntegrado >= mLIMSUPIMSS Then
                ' At or above the upper limit, the afores part is capped the same way as
                ' invalidez, using the base wage times mIVST.
                mTotImssPat8 = ((mSALBA * mIVST * (oPeriodo.Dias + mMes + mDvac - (mDIncap + mDFalta))) * (mCVP / 100))

                Dim mDNOM As Double = oConceptos("DNOM").Total
                Dim mSEPC As Double = oConceptos("SEPD").Total
                Dim mPEND As Double = oConceptos("DPEND").Total
                Dim mCVPp As Double = mAPINF / 100
            Else
                mTotImssPat8 = (mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + mMes + mDvac - (mDIncap + mDFalta))) * (mCVP / 100)

                Dim mSDI As Double = mTRABAJADOR.SueldoIntegrado
                Dim mDNOM As Double = oConceptos("DNOM").Total
                Dim mSEPC As Double = oConceptos("SEPD").Total
                Dim mPEND As Double = oConceptos("DPEND").Total
                Dim mCVPp As Double = mAPINF / 100
            End If

            ' PROIV and PROCV keep two of the parts separately. PIMSP is the sum of all eight.
            oConceptos("PROIV").Total = mTotImssPat6
            oConceptos("PROCV").Total = mTotImssPat8
            oConceptos("PIMSP").Total = mTotImssPat1 + mTotImssPat2 + mTotImssPat3 + mTotImssPat4 + mTotImssPat5 + mTotImssPat6 + mTotImssPat7 + mTotImssPat8
            ' COSO is added to, not set, so calling this twice for the same worker counts the IMSS
            ' cost twice. COS1 is overwritten, so it always holds only this provision.
            oConceptos("COSO").Total += oConceptos("PIMSP").Total
            oConceptos("COS1").Total = oConceptos("PIMSP").Total

        Catch ex As Exception

            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try

    End Function

#End Region

#Region " PROVISION DEL INFONAVIT"

    ''' <summary>
    ''' Charges 5% of the integrated wage over the period days, minus all absent days. Unlike the
    ''' IMSS provision, incapacity days are not separated from absences here.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO


            Dim mDFalta As Integer
            ' Categories starting with "S" get one extra day.
            Dim mMes As Integer = IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 1, 0)
            Dim mDiasMes As Integer = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            Dim mQuin As Integer = 0

            ' One extra day is paid only when all of these hold: the month has 31 days, the
            ' category starts with "Q", the period closes the month, the worker type starts with
            ' "C", and the PagoConfianza flag is on.
            If mDiasMes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mQuin = 1
            End If

            mDFalta = mConcepto("DAUS").Total

            ' With SDI 400, 15 days, one extra day and 2 absences, this gives 400 × 14 × 0.05 =
            ' 280.
            mConcepto("PINFP").Total = oTrabajador.SueldoIntegrado * (oPeriodo.Dias + mMes + mQuin - (mDFalta)) * (0.05)

            ' Adds to the shared COSO total and overwrites COS2 with this provision alone.
            mConcepto("COSO").Total += mConcepto("PINFP").Total
            mConcepto("COS2").Total = mConcepto("PINFP").Total

        Catch ex As Exception

            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)

        End Try

    End Function

#End Region

#Region " PROVISION DEL AGUINALDO "

    ''' <summary>
    ''' Accrues the year-end bonus in proportion to the days paid this period. The bonus days per
    ''' year come from the integration table for the worker type and seniority year.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim dr As DataRow
            Dim DRow() As DataRow
            Dim mDiasAgui As Integer
            Dim mAgui As Double

            Dim mMes As Integer = IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 1, 0)

            Dim mDiasMes As Integer = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            Dim mQuin As Integer = 0

            ' Uses the same extra-day rule for 31-day months as the housing provision.
            If mDiasMes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mQuin = 1
            End If

            Dim antic As Integer

            ' Completed years, and the +1 makes the first year 1. Someone hired in December
            ' with a period ending the next January gets 1.
            antic = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Seniority is written as a quoted value inside the DataTable filter, so the
            ' antiguedad column is matched by that text. Only the first matching row is used.
            DRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antic & "'")

            ' With no matching row, mAgui stays 0, and AGUI, COS3 and the COSO increase are all 0.
            If DRow.Length > 0 Then
                dr = DRow(0)
                mDiasAgui = dr("dias_aguinaldo")
                ' Paid days are DNOM + SEPD + DPEND plus the extra day. With 15 bonus days, 15
                ' paid days and a daily wage of 365, the result is 15/365 × 15 × 365 = 225.
                mAgui = ((mDiasAgui / 365) * (oConceptos("DNOM").Total + oConceptos("SEPD").Total + oConceptos("DPEND").Total + mQuin) * mTRABAJADOR.SueldoDiario)
            End If

            ' Adds to the shared COSO total and overwrites COS3 with this provision alone.
            oConceptos("AGUI").Total = mAgui
            oConceptos("COSO").Total += oConceptos("AGUI").Total
            oConceptos("COS3").Total = oConceptos("AGUI").Total

        Catch ex As Exception

            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)

        End Try

    End Function

#End Region

#Region "PROVISION VACACIONES"

    ''' <summary>
    ''' Same calculation as the bonus, but with dias_vacaciones. The result goes only to PVAC and is
    ''' not added to COSO.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try


            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim dr As DataRow
            Dim DRow() As DataRow
            Dim mDiasVaca As Integer
            Dim mVaca As Double

            Dim mMes As Integer = IIf(Mid(oPeriodo.Categoria, 1, 1) = "S", 1, 0)

            Dim mDiasMes As Integer = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            Dim mQuin As Integer = 0

            If mDiasMes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mQuin = 1
            End If


            Dim antic As Integer

            antic = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Looks up the row for the worker type and seniority year, computed as completed years
            ' plus one.
            DRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antic & "'")
            If DRow.Length > 0 Then
                dr = DRow(0)
                mDiasVaca = dr("dias_vacaciones")
                ' With 12 vacation days, 15 paid days and a daily wage of 365, the result is
                ' 12/365 × 15 × 365 = 180.
                mVaca = ((mDiasVaca / 365) * (oConceptos("DNOM").Total + oConceptos("SEPD").Total + oConceptos("DPEND").Total + mQuin) * mTRABAJADOR.SueldoDiario)
            End If

            ' If no table row matched, PVAC is set to 0.
            oConceptos("PVAC").Total = mVaca

        Catch ex As Exception

            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)

        End Try

    End Function

#End Region

#Region " PROVISION DEL SAR"

    ''' <summary>
    ''' Charges 2% of the integrated wage over the period days plus the 31-day extra day, minus
    ''' absences. The "S"-category extra day is not added here.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            Dim mDFalta As Integer

            Dim mDiasMes As Integer = Date.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
            Dim mQuin As Integer = 0

            If mDiasMes = 31 And Mid(oPeriodo.Categoria, 1, 1) = "Q" And oPeriodo.IsMesFin And Mid(oTrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                mQuin = 1
            End If

            Dim mSARlbs As Double

            ' All absent days from DAUS are subtracted, incapacity included.
            mDFalta = oConceptos("DAUS").Total


            ' With SDI 400, 15 days, no extra day and 1 absence, the result is 400 × 14 × 0.02 =
            ' 112.
            mSARlbs = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias + mQuin - mDFalta) * (2 / 100)


            oConceptos("SAR").Total = mSARlbs
            ' Adds to the shared COSO total and overwrites COS4 with this provision alone.
            oConceptos("COSO").Total += oConceptos("SAR").Total
            oConceptos("COS4").Total = oConceptos("SAR").Total

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function

#End Region

#End Region

#Region "PERCEPCIONES Y DEDUCCIONES FINALES"

#Region "ASIMILADOS"

    ''' <summary>
    ''' Sets the ASIM concept only for workers flagged EsPagadora. For other workers, ASIM is left
    ''' exactly as it was.
    ''' </summary>
    Public Function c_FPEN_FONDO_PENSION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO

            If oTrabajador.EsPagadora Then

                Dim mSM, mCong30VSM, mSMGC, mSueldo, mFPENCong15, mSueldoMens As Double

                ' Multiplying the daily UMA by 30.4 turns it into a monthly figure.
                mSM = gPARAMS02.UMA_Diario * 30.4
                mCong30VSM = mSM * 15
                mSMGC = mCong30VSM / oPeriodo.SecuenciasMes
                mSueldoMens = oTrabajador.SueldoMensual


                ' The monthly salary is split evenly across the period's sequences in the month.
                ' 30000 with 2 sequences gives 15000.
                mSueldo = mSueldoMens / oPeriodo.SecuenciasMes

                ' Concepts 01 and 02 are what this period already pays, so ASIM covers the rest of
                ' the per-period salary. 15000 − 9000 gives 6000.
                mFPENCong15 = oConceptos("01").Total + oConceptos("02").Total

                'Para calcular el asimilado
                If oConceptos("ASIM").Capturado Then
                    ' A captured value in Cap1 replaces the computed amount.
                    oConceptos("ASIM").Total = oConceptos("ASIM").Cap1
                Else
                    oConceptos("ASIM").Total = (mSueldo - mFPENCong15)

                End If

                ' A positive ASIM is treated as fully taxable. A zero or negative one leaves
                ' Exento and Gravado unchanged.
                If oConceptos("ASIM").Total > 0 Then
                    oConceptos("ASIM").Exento = 0
                    oConceptos("ASIM").Gravado = oConceptos("ASIM").Total
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_FPEN_FONDO_PENSION_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Provisión de la prima vacacional"

    ''' <summary>
    ''' Accrues the vacation premium as the vacation accrual times porcentaje_prima. Paid days are
    ''' DNOM + SEPD + DPEND, without the extra 31st-day credit.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dr As DataRow
            Dim DRow() As DataRow
            Dim mPrima As Double
            Dim mMes As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)

            Dim mantig As Integer

            ' Seniority is counted the same way as in the bonus and vacation provisions.
            mantig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            DRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mantig & "'")

            If DRow.Length > 0 Then
                dr = DRow(0)
                Dim mDvac As Integer = dr("dias_vacaciones")
                Dim mporPrima As Double = dr("porcentaje_prima")
                ' With 12 vacation days, 15 paid days, a daily wage of 365 and a 25% premium, the
                ' result is 180 × 0.25 = 45.
                mPrima = (((mDvac) / 365) * (oConceptos("DNOM").Total + oConceptos("SEPD").Total + oConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (mporPrima / 100)
            End If

            ' If no table row matched, mPrima is 0 and PROPV becomes 0.
            oConceptos("PROPV").Total = mPrima

        Catch ex As Exception

            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)

        End Try

    End Function

#End Region

#End Region

#Region "CONCEPTOS FINALES"

#Region "2% SOBRE NOMINA"

    ''' <summary>
    ''' Rebuilds from scratch the payroll-tax amount (2%SN), its base (B2%N) and the BIETU base. It
    ''' scans every concept against the comma-separated key lists in gPARAMS02.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            Dim cadena As String

            ' These three totals are reset first because the loop only adds to them, so running
            ' this again gives the same result.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            ' The loop visits every concept in the collection, including the three totals just
            ' reset.
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS

                ' The commas around the key stop it from matching inside a longer key, so "1"
                ' does not match "10," nor "11,". Every key in Conceptos2pSn, including the last,
                ' must end with a comma to be found.
                cadena = concepto.Clave.Trim & ","

                ''PROTECCION DE CUANDO EL IMSS SALE EN LA LISTA DE PERCEPCIONES 
                ''EL TOTALIZA ESTA EN TRUE PERO EN LA NOMINA NO SE TOTALIZA, NI SE CONSIDERA COMO PERCEPCION
                ''SI ESTE CONCEPTO VIENE EN TOTAL MAYOR A CERO NO SE PUEDE RESTAR, EN PERCEPCIONES SOLO LO ESTA AGREGANDO
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & cadena) <> 0 And concepto.TipoConcepto.Trim = "P" And concepto.Total <> 0 And concepto.Totaliza Then
                    ' The parameter is multiplied as it stands, so it must be a fraction. A value
                    ' of 0.02 on a total of 1000 adds 20 to 2%SN and 1000 to B2%N.
                    mCONCEPTOS("2%SN").Total += concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += concepto.Total
                End If

                ' The IETU list is searched as whole comma-separated keys, so a key contained
                ' inside another listed key does not count.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & concepto.Clave.Trim & ",") <> 0 Then mCONCEPTOS("BIETU").Total += concepto.Total

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "Percepciones"

    ''' <summary>
    ''' Rebuilds PERC as the sum of all totalizing perceptions. NOGR is rebuilt as the sum of
    ''' perceptions of class AJUSTE, whether they totalize or not.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each concepto As CLS_CONCEPTO In mCONCEPTOS

                ' A concept of type "P" counts toward PERC only when its Totaliza flag is set.
                If concepto.TipoConcepto.Trim = "P" And concepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += concepto.Total
                End If
                ' This test is separate from the one above, so a totalizing adjustment counts in
                ' both PERC and NOGR.
                If concepto.TipoConcepto.Trim = "P" And concepto.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Deducciones"

    ''' <summary>
    ''' Rebuilds DEDU as the sum of every totalizing concept of type "D". Because DEDU is reset
    ''' first, the result does not depend on earlier runs.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTOS("DEDU").Total = 0

            For Each concepto As CLS_CONCEPTO In mCONCEPTOS

                If concepto.TipoConcepto.Trim = "D" And concepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

    '25-01-2013 Para la impresion del recibo electronico se necesita el totalizado del sobre giro cuando es posible que el trabajador necesite cheque para la nomina
    '25-01-2013 Se genera el sobre giro en automatico

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Derives the net pay as PERC − DEDU, so c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must
        ' run first. It then records any overdraft and places the net in the concept matching the
        ' worker's payment type.
        Try

            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim mTotal As Double = oConceptos("PERC").Total - oConceptos("DEDU").Total
            Dim sobre As Double
            'Se inserta el sobre a la deduccion automatica con el total de la formula

            If oConceptos("DEDU").Total <> 0 Then

                'Aqui se insertan las deducciones automaticas
                CLS_CONCEPTO.CreaSobreGiro(oTrabajador.Clave.Trim, oPeriodo.SecuenciaActual, mTotal, oPeriodo.Clave.Trim)

                ' A negative net is stored as a positive overdraft. A net of −150 makes SGIRO 150,
                ' while a positive or zero net makes it 0.
                If mTotal < 0 Then
                    sobre = (mTotal * -1)
                    oConceptos("SGIRO").Total = sobre
                Else
                    oConceptos("SGIRO").Total = 0
                End If

            End If

            ' A captured SGIRO value overrides the computed one. This check runs even when DEDU is
            ' 0 and SGIRO was not recalculated.
            If oConceptos("SGIRO").Capturado Then
                oConceptos("SGIRO").Total = oConceptos("SGIRO").Cap1
            End If

            ' All three payment totals are cleared first, so at most one carries the net. An
            ' unrecognized payment type leaves all three at 0.
            oConceptos("CHEQ").Total = 0
            oConceptos("TOTA").Total = 0
            oConceptos("TARJ").Total = 0

            ' The comparison ignores case and surrounding spaces. The net is stored even when it
            ' is negative.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                oConceptos("TARJ").Total = mTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                oConceptos("CHEQ").Total = mTotal
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                oConceptos("TOTA").Total = mTotal
            End If

        Catch ex As Exception

            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Clears the three payment totals so that no amount is paid to the worker through any channel.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            mCONCEPTOS("CHEQ").Total = 0
            mCONCEPTOS("TOTA").Total = 0
            mCONCEPTOS("TARJ").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function


#End Region

#End Region

    'El impuesto que se calcula se totaliza en los conceptos
    'PGR1, PGR2 y PGR3 (estos son conceptos invisibles con la formula vacia)
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Adds the taxable part of a concept, Total minus Exento, into one of three hidden
        ' accumulators chosen by its Reglamento code. These accumulators are only added to here,
        ' so whoever calls this must reset them per worker.
        Try
            ' A concept with any other Reglamento value contributes to none of the accumulators.
            Select Case mCONCEPTO.Reglamento

                Case 80 'P
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 'V
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 'O
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento

            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
End Class
