''' <summary>
''' Clase que aporta los servicios del sistema de nominas (separada para facilitar su mantenimiento)
''' </summary>
Partial Public Class CLS_LORVAVEX
    Implements I_FORMULARIO


#Region "LISTADO DE CONCEPTOS"

    ''' <summary>
    ''' Computes the employer social-security provision for one worker and period, and writes its
    ''' parts to PROIV and PROCV and their sum to PIMSP. It reads the DAUS and DINCAP totals, so
    ''' c_NO_CALCULADO_INCAPACITADO or another step must have filled them first. On any exception it
    ''' shows a message box, and totals already written before the failure keep their new values.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' tsd is the daily base for the caps and the fixed fee: UMA_Diario when the PIMSP
            ' concept's AplicaUma is exactly "SI", otherwise SalarioMinimoDf.
            Dim tsd As Double = CDbl(IIf(COL_CONCEPTOS.Item("PIMSP").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))

            ' TopePatron (25 bases) decides when IV and PROCV switch from the worker's salary to
            ' tsd times IVST. TopeObrero (3 bases) is the threshold above which CPP is charged.
            ' Example: tsd 100 gives TopePatron 2500 and TopeObrero 300.
            Dim TopePatron As Double = tsd * 25
            Dim TopeObrero As Double = tsd * 3

            ' Categories whose first letter is "S" get one extra day in every day count below. The
            ' comparison is case-sensitive.
            Dim isTQ As Integer = IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            ' MesCorto is left at 0 in this function, so the extra short-month day used by the
            ' other provisions never reaches these terms.
            Dim MesCorto As Integer = 0


            Dim dREG() As DataRow
            Dim Reg As DataRow
            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim RT As Double
            Dim IV As Double
            Dim IVPAT As Double
            Dim GUARD As Double
            Dim APINF As Double
            Dim RETIRO As Double
            Dim CVP As Double
            Dim IVST As Double


            ' Rates come from the newest row dated on or before the period's end. With no row, every
            ' rate stays 0 and PIMSP ends as 0.
            dREG = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If dREG.Length > 0 Then
                Reg = dREG(0)
                CFP = Reg.Item("cfp")
                CPP = Reg.Item("cpp")
                PDP = Reg.Item("pdp")
                CRPP = Reg.Item("crpp")
                IV = Reg.Item("ivp")
                GUARD = Reg.Item("guard")
                IVST = Reg.Item("ivst")
                ' Only retiro, cvp and APINF are guarded against DBNull and fall back to 0. A null
                ' in the other rate columns raises an exception, and control goes to the Catch.
                RETIRO = CDbl(IIf(Not IsDBNull(Reg.Item("retiro")), Reg.Item("retiro"), 0))
                CVP = CDbl(IIf(Not IsDBNull(Reg.Item("cvp")), Reg.Item("cvp"), 0))
                APINF = CDbl(IIf(Not IsDBNull(Reg.Item("APINF")), Reg.Item("APINF"), 0))
            End If
            ' DISEM is the absence days that are not incapacity, and DNOT is the incapacity days,
            ' so DNOT + DISEM equals the DAUS total. Example: DAUS 3 and DINCAP 1 give DISEM 2 and
            ' DNOT 1.
            Dim DISEM As Integer = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DINCAP").Total
            Dim DNOT As Integer = mCONCEPTOS.Item("DINCAP").Total

            Dim dbRP() As DataRow
            Dim dRP As DataRow

            ' The work-risk rate comes from the first employer-registry row whose CLAVE_TRABAJADOR
            ' equals the worker's key. When no row matches, RT is 0 and the risk term is 0.
            dbRP = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dbRP.Length > 0 Then
                dRP = dbRP(0)
                RT = dRP.Item("RIESGO_TRABAJO")
            Else
                RT = 0
            End If


            Dim _CFP, _CPP, _PDP, _CRPP, _RT_, IV_, _GUARD, _IVST, _RET, _CVP, _APINF As Double
            ' The fixed fee is charged on tsd, not on the salary, and only incapacity days are
            ' deducted from the paid days. Example: tsd 100, Dias 15, isTQ 0, DNOT 1 and CFP 20
            ' give 100 × 14 × 0.20 = 280.
            _CFP = tsd * (oPERIODO.Dias + isTQ + MesCorto - DNOT) * (CFP / 100)
            ' Only the part of the integrated salary above TopeObrero is charged. Example: salary
            ' 450 with TopeObrero 300 charges CPP on 150 per day.
            If mTRABAJADOR.SueldoIntegrado > TopeObrero Then
                _CPP = (mTRABAJADOR.SueldoIntegrado - TopeObrero) * (oPERIODO.Dias + isTQ + MesCorto - DNOT) * (CPP / 100)
            Else
                _CPP = 0
            End If
            ' PDP and CRPP use the full integrated salary over the same day count as the fixed
            ' fee.
            _PDP = (mTRABAJADOR.SueldoIntegrado) * (oPERIODO.Dias + isTQ + MesCorto - DNOT) * (PDP / 100)
            _CRPP = (mTRABAJADOR.SueldoIntegrado) * (oPERIODO.Dias + isTQ + MesCorto - DNOT) * (CRPP / 100)
            ' From here on, the risk, IV, guardería and CV terms deduct all absence days (DNOT +
            ' DISEM), not only incapacity.
            _RT_ = (mTRABAJADOR.SueldoIntegrado) * (oPERIODO.Dias + isTQ + MesCorto - (DNOT + DISEM)) * (RT / 100)

            ' At or above TopePatron, the base is tsd times IVST instead of the salary. This
            ' branch's day count does not include MesCorto.
            If mTRABAJADOR.SueldoIntegrado >= TopePatron Then
                IV_ = (tsd * IVST) * (oPERIODO.Dias + isTQ - (DNOT + DISEM)) * (IV / 100)
            Else
                IV_ = (mTRABAJADOR.SueldoIntegrado) * (oPERIODO.Dias + isTQ + MesCorto - (DNOT + DISEM)) * (IV / 100)
            End If

            _GUARD = (mTRABAJADOR.SueldoIntegrado) * (oPERIODO.Dias + isTQ + MesCorto - (DNOT + DISEM)) * (GUARD / 100)

            ' PROCV uses the same choice of base as IV, with the CVP rate applied instead of IV.
            If mTRABAJADOR.SueldoIntegrado >= TopePatron Then
                _IVST = (tsd * IVST) * (oPERIODO.Dias + isTQ + MesCorto - (DNOT + DISEM)) * (CVP / 100)
                Dim dNOMINA As Double = mCONCEPTOS.Item("DNOM").Total
                Dim dSEP As Double = mCONCEPTOS.Item("SEPD").Total
                Dim dPEND As Double = mCONCEPTOS.Item("DPEND").Total
                Dim _PCTAPINF As Double = (APINF / 100)
            Else
                _IVST = (mTRABAJADOR.SueldoIntegrado) * (oPERIODO.Dias + isTQ + MesCorto - (DNOT + DISEM)) * (CVP / 100)
                Dim dNOMINA As Double = mTRABAJADOR.SueldoIntegrado
                Dim dSEP As Double = mCONCEPTOS.Item("DNOM").Total
                Dim dPEND As Double = mCONCEPTOS.Item("SEPD").Total
                Dim dPEND2 As Double = mCONCEPTOS.Item("DPEND").Total
                Dim _PCTAPINF As Double = (APINF / 100)
            End If
            ' PIMSP is the sum of the eight computed terms. IV_ and _IVST are also written on
            ' their own to PROIV and PROCV.
            mCONCEPTOS.Item("PROIV").Total = IV_
            mCONCEPTOS.Item("PROCV").Total = _IVST
            mCONCEPTOS.Item("PIMSP").Total = _CFP + _CPP + _PDP + _CRPP + _RT_ + IV_ + _GUARD + _IVST
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes the housing-fund provision as 5% of the integrated salary over the paid days less
    ''' all DAUS days, and writes it to PINFP. Example: salary 500, Dias 15, isTQ 0, MesCorto 0 and
    ''' DAUS 2 give 500 × 13 × 0.05 = 325.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim oPERIODO As CLS_PERIODO = mPERIODO

            Dim isTQ As Integer = IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim MesCorto As Integer = 0
            ' MesCorto becomes 1 only when all of these hold: the starting month has 31 days, the
            ' category starts with "Q", IsMesFin is set, the worker type starts with "C", and
            ' PagoConfianza is on. And does not short-circuit, so every operand is evaluated.
            If DiasMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza Then MesCorto = 1

            Dim RT_, AG_, GV_, DISU_, IV_ As Double
            Dim DNOT, DISEM As Integer

            DISEM = mCONCEPTOS.Item("DAUS").Total
            RT_ = oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + isTQ + MesCorto - DISEM) * (5 / 100)
            COL_CONCEPTOS.Item("PINFP").Total = RT_

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Accrues the year-end bonus. The bonus days for the worker type and seniority are prorated
    ''' over 365 and multiplied by the paid days (DNOM + SEPD + DPEND + MesCorto) and the plain
    ''' daily salary. Example: 15 bonus days, 15 paid days and SueldoDiario 300 give 15/365 × 15 ×
    ''' 300 ≈ 184.93.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim isTQ As Integer = IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim MesCorto As Integer = 0
            If DiasMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza Then MesCorto = 1


            Dim dbFACT() As DataRow
            Dim dFACT As DataRow
            Dim ANT As Integer
            Dim DiasAguinaldo As Double
            ' ANT is the completed years of service up to the period end, plus one. A worker hired
            ' on the last day of a year gets ANT = 1 for a period ending the next day.
            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' The lookup matches the worker type (trimmed) and ANT, which is written as a quoted
            ' string. When no row matches, DiasAguinaldo stays 0 and AGUI is written as 0. CInt
            ' rounds any fractional dias_aguinaldo.
            dbFACT = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")

            If dbFACT.Length > 0 Then
                DiasAguinaldo = CInt(dbFACT(0).Item("dias_aguinaldo")) / 365 * (COL_CONCEPTOS.Item("DNOM").Total + COL_CONCEPTOS.Item("SEPD").Total + COL_CONCEPTOS.Item("DPEND").Total + MesCorto) * mTRABAJADOR.SueldoDiario
            End If
            COL_CONCEPTOS.Item("AGUI").Total = DiasAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Accrues vacation pay the same way as the bonus, but uses dias_vacaciones and writes to PVAC.
    ''' Example: 12 vacation days, 15 paid days plus MesCorto 1, and SueldoDiario 300 give 12/365 ×
    ''' 16 × 300 ≈ 157.81.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim isTQ As Integer = IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim DiasMes As Integer = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim MesCorto As Integer = 0
            If DiasMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza Then MesCorto = 1
            Dim dbFACT() As DataRow
            Dim dFACT As DataRow
            Dim ANT As Integer
            Dim DiasVacas As Double
            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            dbFACT = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")
            If dbFACT.Length > 0 Then
                DiasVacas = CInt(dbFACT(0).Item("dias_vacaciones")) / 365 * (COL_CONCEPTOS.Item("DNOM").Total + COL_CONCEPTOS.Item("SEPD").Total + COL_CONCEPTOS.Item("DPEND").Total + MesCorto) * mTRABAJADOR.SueldoDiario
            End If
            COL_CONCEPTOS.Item("PVAC").Total = DiasVacas
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes the retirement provision as 2% of the integrated salary over Dias + MesCorto −
    ''' DAUS, and writes it to SAR. Unlike the other provisions, no extra day is added for "S"
    ''' categories here.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim DiasMes As Integer = Date.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim MesCorto As Integer = 0
            If DiasMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza Then MesCorto = 1


            Dim DISEM As Integer = COL_CONCEPTOS.Item("DAUS").Total
            Dim _SAR As Double = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + MesCorto - DISEM) * (2 / 100))
            COL_CONCEPTOS.Item("SAR").Total = _SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Accrues the vacation premium: vacation days / 365 × (DNOM + SEPD + DPEND) × daily salary ×
    ''' porcentaje_prima / 100. MesCorto is not added here. Example: 12 days, 15 paid days, salary
    ''' 300 and 25% give ≈ 36.99. With no factor row, PROPV is 0.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim isTQ As Integer = IIf(Mid(oPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim ANT As Integer
            Dim Prima As Double
            ANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DiasVactas As Double
            Dim PctPrima As Double
            Dim dbFACT() As DataRow
            Dim dFACT As DataRow
            dbFACT = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANT & "'")
            If dbFACT.Length > 0 Then
                DiasVactas = CInt(dbFACT(0).Item("dias_vacaciones"))
                PctPrima = CDbl(dbFACT(0).Item("porcentaje_prima"))
                Prima = DiasVactas / 365 * (COL_CONCEPTOS.Item("DNOM").Total + COL_CONCEPTOS.Item("SEPD").Total + COL_CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PctPrima / 100)
            End If
            COL_CONCEPTOS.Item("PROPV").Total = Prima

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Rebuilds 2%SN, B2%N and BIETU from scratch on every call by zeroing them and then scanning
    ''' every concept in the collection. _2PorcientoSobreNomina is multiplied as stored, with no
    ''' division by 100.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCON As CLS_CONCEPTO
            Dim clave As String
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            For Each oCON In mCONCEPTOS
                ' The key matches only a whole entry of Conceptos2pSn, spaces stripped.
                clave = "," & oCON.Clave.Trim & ","
                ' InStr returns a position, and any nonzero position counts as a match. Example:
                ' the list "SUEL, HEX" becomes ",SUEL,HEX,", so ",SUEL," matches and ",SUE," does
                ' not. A concept counts only when it is also type "P", has a nonzero total and
                ' Totaliza is set.
                If InStr("," & Replace(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Conceptos2pSn, " ", "") & ",", clave) And oCON.TipoConcepto.Trim = "P" And oCON.Total <> 0 And oCON.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total += oCON.Total * (LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += oCON.Total
                End If
                ' The key matches only a whole entry of ConceptosIETU too. Type, Totaliza and zero
                ' totals are not checked.
                If InStr("," & Replace(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ConceptosIETU, " ", "") & ",", clave) Then
                    mCONCEPTOS.Item("BIETU").Total += oCON.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Totals perceptions. PERC sums every type "P" concept with Totaliza set. NOGR sums type "P"
    ''' concepts of class AJUSTE whether or not Totaliza is set. Both are zeroed first, so repeated
    ''' calls do not double-count.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCON As CLS_CONCEPTO
            Dim clave As String
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each oCON In mCONCEPTOS
                If oCON.TipoConcepto.Trim = "P" And oCON.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += oCON.Total
                End If
                If oCON.TipoConcepto.Trim = "P" And oCON.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += oCON.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DEDU is zeroed and then rebuilt as the sum of every type "D" concept with Totaliza set.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim oCON As CLS_CONCEPTO
            Dim clave As String
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each oCON In mCONCEPTOS
                If oCON.TipoConcepto.Trim = "D" And oCON.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += oCON.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Net pay is PERC minus DEDU, so c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ must run before
    ''' this. The amount goes to exactly one of TARJ, CHEQ or TOTA, chosen by the trimmed payment
    ''' type in any case. Any other payment type leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim COL_CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TEA As Double = COL_CONCEPTOS.Item("PERC").Total - COL_CONCEPTOS.Item("DEDU").Total
            mCONCEPTOS.Item("CHEQ").Total = 0
            mCONCEPTOS.Item("TOTA").Total = 0
            mCONCEPTOS.Item("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCONCEPTOS.Item("TARJ").Total = TEA
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = TEA
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCONCEPTOS.Item("TOTA").Total = TEA
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, which the IMSS,
    ''' INFONAVIT and SAR provisions read. It then zeroes CHEQ for card or cheque payment and TOTA
    ''' for any other payment type. TARJ is not touched.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

#End Region

#Region "FORMULAS SUBRUTINA"

    ''' <summary>
    ''' Fills perceptions that still have a zero total. If a perception is captured, its total
    ''' becomes the first nonzero value among Cap1, Cap2 and Cap3. Concepts whose total is already
    ''' nonzero are skipped entirely.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            Dim oCON As CLS_CONCEPTO
            For Each oCON In mCONCEPTOS
                ' This is the only type check in the file that upper-cases the type, so a
                ' lowercase "p" counts here but not in the totaling functions.
                If oCON.TipoConcepto.Trim.ToUpper = "P" And oCON.Total = 0 Then
                    If oCON.Capturado Then
                        If oCON.Cap1 <> 0 Then
                            oCON.Total = oCON.Cap1
                        ElseIf oCON.Cap2 <> 0 Then
                            oCON.Total = oCON.Cap2
                        ElseIf oCON.Cap3 <> 0 Then
                            oCON.Total = oCON.Cap3
                        Else
                            oCON.Total = 0
                        End If
                    End If
                    ' Every zero-total perception, captured or not, has its exempt part reset to
                    ' 0. It is taxed in full only when ClaseCon is exactly "NORMAL", untrimmed and
                    ' case-sensitive; otherwise Gravado is 0.
                    oCON.Exento = 0
                    oCON.Gravado = IIf(oCON.ClaseCon = "NORMAL", oCON.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept (Total − Exento) to PGR1, PGR2 or PGR3 when its
    ''' Reglamento is 80, 86 or 79; any other value adds nothing. The targets are never zeroed here,
    ''' so they keep accumulating across calls.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
