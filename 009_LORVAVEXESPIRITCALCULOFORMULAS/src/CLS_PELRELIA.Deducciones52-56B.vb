' Payroll deduction formulas for the concepts coded 52 through 56B, written as one part of the
' CLS_PELRELIA class. Each method reads the worker, the period and the concept collection, and
' writes its results into concept Total (and sometimes Exento/Gravado) fields; no method sets a
' return value. The common pattern is that a captured concept takes its manually entered Cap
' value, and otherwise the amount is derived from other concepts' totals, gPARAMS02 settings and
' DataTables in MOD_TABLAS. Several methods read totals that other formulas produce (45, 42, 51,
' 52, 53), so those must be computed first. Most methods show a message box and swallow errors,
' while d_52_Imss and d_56_CreditoInfonavit show it and rethrow.
Imports System.Windows.Forms

Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Computes the IMSS worker deduction (concept 52) and its 52A share (the IVT + CVT branches),
    ''' from the integrated salary, the day counts in the concept collection and the rate row in
    ''' effect at the period start.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal operacion As String)
        Dim oConcepto As CLS_CONCEPTO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim cANUALES As CLS_COLLECTION_CONCEPTOS
        Dim rows() As DataRow

        Dim rowTabla As DataRow
        Dim rCPT, rPDT, rCRPT, rIVT, rCVT, dUMA_ST As Double
        Dim rCVST As Integer
        Dim rIVST As Integer

        Dim CPT, PDT, IVT, CVT, CRPT As Double
        Dim CPTD, PDTD, CRPTD, IVTD, CVTD, diasImss, diasAdicional, ds52Imss, SeptimoDia As Integer
        Dim _52Imss, BaseImss, desc52 As Double

        Try
            oConceptos = mCONCEPTOS
            oTrabajador = mTRABAJADOR
            cANUALES = mANUALES
            ' Daily reference value for caps and thresholds: the UMA when concept 52 has AplicaUma
            ' = "SI", otherwise the minimum wage.
            dUMA_ST = IIf(oConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            desc52 = IIf(oConceptos("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim diasEnMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ds52Imss = CInt(cANUALES("DAUS").AcumuladoMensual)
            ds52Imss = CInt(ds52Imss - (cANUALES("DINCAP").AcumuladoMensual + cANUALES("DIASM").AcumuladoMensual + cANUALES("DIAST").AcumuladoMensual))

            If SeptimoDia >= 7 Then
                ds52Imss = ds52Imss - 7
            Else
                ds52Imss = 0
            End If

            ' Days in this period's DAUS total, less incapacity and absence days; these are
            ' removed only from the IVT and CVT day counts below.
            Dim ds52 As Integer = CInt(oConceptos("DAUS").Total)
            ds52 = CInt(ds52 - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total))

            Dim ds52Total As Integer = ds52Imss + ds52
            ds52Total = IIf(ds52Total < 0, 0, ds52Total)

            ' Base contribution days are the worker's DVIG days plus DPEND pending days.
            diasImss = oConceptos("DVIG").Total + oConceptos("DPEND").Total
            'Agregando 1 dia a faltante de trabajadores de confianza con 31 dias - 03/07/2013
            diasAdicional = 0
            ' The extra day needs all of these: a 31-day month, a period category starting with Q
            ' or M, a month-end period, CategoriaFactor "C" with PagoConfianza enabled, and
            ' operacion = "N".
            If (diasEnMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin) And (oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza) And operacion = "N" Then
                diasAdicional = 1
            End If

            oConcepto = mCONCEPTOS("52")

            diasImss = diasImss + diasAdicional
            ' Three branches contribute on the base days less incapacity and absences; IVT and CVT
            ' also subtract ds52. Example: diasImss 15, DINCAP 2, DIAST 1, ds52 1 gives CPTD 12
            ' and IVTD 11.
            CPTD = CInt(diasImss - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total))
            PDTD = CInt(diasImss - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total))
            CRPTD = CInt(diasImss - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total))
            IVTD = CInt(diasImss - ds52 - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total))
            CVTD = CInt(diasImss - ds52 - (oConceptos("DINCAP").Total + oConceptos("DIASM").Total + oConceptos("DIAST").Total))

            ' Negative day counts are floored at 0 so that no branch can yield a negative amount.
            CPTD = IIf(CPTD < 0, 0, CPTD)
            PDTD = IIf(PDTD < 0, 0, PDTD)
            CRPTD = IIf(CRPTD < 0, 0, CRPTD)
            IVTD = IIf(IVTD < 0, 0, IVTD)
            CVTD = IIf(CVTD < 0, 0, CVTD)
            ' A captured amount is taken from the first nonzero Cap field, in the order Cap1,
            ' Cap2, Cap3. Only the Cap1 case also adds that amount to the DNOM total.
            If oConcepto.Capturado Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                    mCONCEPTOS("DNOM").Total += oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                ' Workers earning below 1.0452 times the minimum wage get a 52 total of 0; 52A is
                ' not written in this case. Example: minimum wage 100 sets the threshold at
                ' 104.52.
                If oTrabajador.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    oConceptos("52").Total = 0
                Else
                    _52Imss = (oConceptos("DVAC").Total * oConceptos("21").Total + oConceptos("30").Total) / 365
                    _52Imss = (oConceptos("10").Total + oConceptos("19").Total + oConceptos("18").Total + oConceptos("17").Total + oConceptos("45").Total) / diasImss

                    ' Every branch below is based on the integrated salary (SueldoIntegrado), not
                    ' the daily salary.
                    BaseImss = oTrabajador.SueldoIntegrado

                    ' The rate row is the most recent one whose FECHA is not after the period
                    ' start date. If no row qualifies, every rate stays 0, so
                    ' every computed branch and the total come out 0.
                    rows = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaInicial & "'", "FECHA DESC")
                    If rows.Length > 0 Then
                        rowTabla = rows(0)
                        rCPT = IIf(Not IsDBNull(rowTabla("cpt")), rowTabla("cpt"), 0)
                        rPDT = IIf(Not IsDBNull(rowTabla("pdt")), rowTabla("pdt"), 0)
                        rCRPT = IIf(Not IsDBNull(rowTabla("crpt")), rowTabla("crpt"), 0)
                        rIVT = IIf(Not IsDBNull(rowTabla("ivt")), rowTabla("ivt"), 0)
                        rCVT = IIf(Not IsDBNull(rowTabla("cvt")), rowTabla("cvt"), 0)
                        rCVST = IIf(Not IsDBNull(rowTabla("cvst")), rowTabla("cvst"), 0)
                        rIVST = IIf(Not IsDBNull(rowTabla("ivst")), rowTabla("ivst"), 0)
                    End If

                    ' CPT applies only to the part of the salary above three times the reference
                    ' value, and is floored at 0. Example: base 400, reference 100, rate 0.4, 15
                    ' days gives (400 - 300) * 0.004 * 15 = 6.
                    CPT = (BaseImss - (dUMA_ST * 3)) * (rCPT / 100) * CPTD

                    If CPT < 0 Then
                        CPT = 0
                    End If

                    ' PDT and CRPT apply their rates to the whole integrated salary with no cap.
                    PDT = BaseImss * (rPDT / 100) * PDTD
                    CRPT = BaseImss * (rCRPT / 100) * CRPTD

                    ' The IVT base is capped at rIVST times the reference value. Example: rIVST 25
                    ' and reference 100 cap it at 2500, so a salary of 3000 is charged as 2500.
                    If oTrabajador.SueldoIntegrado >= rIVST * dUMA_ST Then
                        IVT = dUMA_ST * rIVST * (rIVT / 100) * IVTD
                    Else
                        IVT = oTrabajador.SueldoIntegrado * (rIVT / 100) * IVTD
                    End If

                    ' CVT uses the same cap scheme as IVT, with its own multiplier, rCVST.
                    If oTrabajador.SueldoIntegrado >= rCVST * dUMA_ST Then
                        CVT = dUMA_ST * rCVST * (rCVT / 100) * CVTD
                    Else
                        CVT = oTrabajador.SueldoIntegrado * (rCVT / 100) * CVTD
                    End If

                    If CPT < 0 Then
                        CPT = 0
                    End If
                    ' The 52 total includes all five branches, so the 52A amount is a portion of
                    ' 52 rather than an extra charge.
                    oConceptos("52").Total = (CPT + PDT + CRPT + IVT + CVT)
                    oConceptos("52A").Total = IVT + CVT
                End If
            End If

        Catch ex As Exception
            ' The error is rethrown after the message, so the caller sees this failure, unlike
            ' most formulas in this file.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            Throw
        End Try

    End Function

#End Region

    ''' <summary>
    ''' A captured Cap1 replaces the 52A total; otherwise the total written by d_52_Imss stays.
    ''' Either way Exento and Gravado are set to 0, so running this after d_52_Imss lets the capture
    ''' take precedence.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 becomes the 52D total; otherwise the existing total is kept. Exento and
    ''' Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function

#Region "P.ESPECIALES / DEDUCCIONES"
    ''' <summary>
    ''' VALES DE DESPENSA
    ''' D53 = E45
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The captured branch also writes Cap1 into concept 45, so 45 and 53 end up equal
                ' either way. The uncaptured branch needs 45 to be computed beforehand.
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 overrides the 53A total, and Exento and Gravado are always reset to 0.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A total is written only when the concept is captured; otherwise 53B keeps whatever total it
    ''' already had.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A total is written only when the concept is captured; otherwise 53C is left unchanged.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the 53D total from a capture, or from concept 53 for certain workers; it must run
    ''' after d_53_VALES_DESPENSA_ so that the 53 total is current.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                ElseIf CType(mTRABAJADOR, CLS_TRABAJADORc).ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And (CType(mTRABAJADOR, CLS_TRABAJADORc).TipoFactor.Trim = "SPA" Or CType(mTRABAJADOR, CLS_TRABAJADORc).TipoFactor.Trim = "SNA" Or CType(mTRABAJADOR, CLS_TRABAJADORc).TipoFactor.Trim = "SMB") Then
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' FONDO DE AHORRO
    ''' D54 = E42
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mSALDOS"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' A capture with Cap1 = 0 changes nothing, so 54 and 54A keep their prior totals.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' When not captured, 54 and its mirror 54A both copy concept 42, so 42 must be
                    ' computed first. For TipoNomina 6 both are then forced to 0.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A total is written only when the concept is captured; otherwise 54D keeps its current total.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "PERCEPCIONES/DEDUCCIONES"

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' The pension base adds the 51, 51B and 51C totals; 51A is passed separately.
                    Dim dBase51 As Double = .Item("51").Total + .Item("51B").Total + .Item("51C").Total
                    ' LoadKardexBasico is called on the worker before the pension calculation,
                    ' which also receives the PERC, 51A, 52 and NOGR totals. Those concepts must
                    ' therefore already be computed when this runs.
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(mPERIODO.TipoNomina), mPERIODO.Clave, .Item("PERC").Total, dBase51, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

#End Region

#Region "DEDUCCIONES/PERCEPCIONES"
    ''' <summary>
    ''' Computes the housing credit deduction (concept 56) from the credit type, the value and the
    ''' days to charge, either from a capture or by formula.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim oConcepto As CLS_CONCEPTO
        Dim oPeriodo As CLS_PERIODO
        Dim oTrabajador As CLS_TRABAJADORc
        Dim UMA, Dias, diasMes, UMAInfonavit, InfonavitVSM, DT, STVT As Double
        Dim fFactorInfonavit As Object
        Dim Rows() As DataRow
        Dim dto As Double = 0
        Try
            oPeriodo = mPERIODO
            oTrabajador = mTRABAJADOR
            ' Monthly divisor for fixed-amount credits: 30 for CategoriaFactor "C", otherwise the
            ' real number of days in the starting month.
            diasMes = IIf(oTrabajador.CategoriaFactor.Trim = "C", 30, System.DateTime.DaysInMonth(oPeriodo.FechaInicial.Year, oPeriodo.FechaInicial.Month))
            Dim RecordCounts As Integer
            Dim strSQLincapacidad As String
            Dim rowsIncapacidad() As DataRow
            Dim devDias As Integer = 0

            ' Same extra-day rule as in d_52_Imss, but without the operacion check.
            If (System.DateTime.DaysInMonth(oPeriodo.FechaInicial.Year, oPeriodo.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin) And (oTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza) Then
                devDias = 1
            End If
            oConcepto = mCONCEPTOS("56")
            ' A captured amount is taken from the first nonzero Cap field; if all are 0, the total
            ' becomes 0.
            If oConcepto.Capturado Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                ' Workers whose Tipo_mov_infonavit is 1 get 0. Credit types other than 1 to 4
                ' leave the existing total untouched.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        ' In proportional mode, the base days are reduced by one for each absence
                        ' row (types F, O, P, R, S) and each incapacity row (I, M, T) dated from
                        ' the credit start to the period end. The result is floored at 0.
                        If mTRABAJADOR.InfonavitProporcional Then
                            Dias = mTRABAJADOR.DiasCalculoInfonavit

                            ' Apostrophes in the worker key are doubled so that the
                            ' DataTable.Select filter expression stays well formed.
                            strSQLincapacidad = "(cve146='" + oTrabajador.Clave.Trim.Replace("'", "''") + "') and (fha194>='" + Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") + "' and fha194<='" + Format(oPeriodo.FechaFinal, "dd/MM/yyyy") + "') and (tipo IN ('F','O','P','R','S'))"

                            rowsIncapacidad = MOD_TABLAS.gdtFALTAS.Select(strSQLincapacidad)

                            RecordCounts = rowsIncapacidad.Length
                            strSQLincapacidad = "(CLAVE_TRABAJADOR='" + oTrabajador.Clave.Trim.Replace("'", "''") + "') and (FECHA>='" + Format(oTrabajador.FechaIniciaCredito, "dd/MM/yyyy") + "' and FECHA<='" + Format(oPeriodo.FechaFinal, "dd/MM/yyyy") + "') and (tipo in ('I','M','T'))"
                            rowsIncapacidad = MOD_TABLAS.gdtINCAPACIDADES.Select(strSQLincapacidad)
                            RecordCounts += rowsIncapacidad.Length

                            Dias -= RecordCounts
                            If Dias <= 0 Then
                                Dias = 0
                            End If
                        Else
                            ' Otherwise the days are the sum of the DNOM, DVAC, DIASC, DPEND and
                            ' SEPD totals, plus the extra day.
                            Dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            Dias += devDias
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' For credits granted up to this cutoff, the percentage comes from the
                            ' discount table, located by the salary expressed as a multiple of the
                            ' UMA or the minimum wage. Later credits use ValorCredito directly as
                            ' the percentage.
                            If oTrabajador.FechaOtorgamiento <= "30/1/1998" Then
                                UMAInfonavit = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                InfonavitVSM = oTrabajador.SueldoIntegrado / UMAInfonavit
                                ' Picks the row whose range satisfies Rango_inferior < multiple <=
                                ' Rango_superior. If no row matches, dto stays 0 and the deduction
                                ' is 0.
                                Rows = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & InfonavitVSM & " AND Rango_superior >= " & InfonavitVSM)
                                If Rows.Length > 0 Then
                                    ' Only the values 20, 25 and 30 select a table column; any
                                    ' other ValorCredito is used as the percentage itself.
                                    If oTrabajador.ValorCredito = 20 Then
                                        dto = Rows(0)("20%")
                                    ElseIf oTrabajador.ValorCredito = 25 Then
                                        dto = Rows(0)("25%")
                                    ElseIf oTrabajador.ValorCredito = 30 Then
                                        dto = Rows(0)("30%")
                                    Else
                                        dto = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                dto = mTRABAJADOR.ValorCredito
                            End If

                            ' Percentage of the integrated salary over the charged days. Example:
                            ' dto 20, salary 500, 15 days gives 20 * 7500 / 100 = 1500.
                            oConcepto.Total = (dto * (mTRABAJADOR.SueldoIntegrado * Dias) / 100)
                            DT = (mTRABAJADOR.SueldoIntegrado * 30) / 100
                            STVT = (dto / 100)
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' A fixed monthly amount prorated by days. Example: 3000 / 30 * 15 =
                            ' 1500.
                            oConcepto.Total = mTRABAJADOR.ValorCredito / diasMes * Dias
                            DT = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ' A multiple-based credit: the value times FactorSubcidio (or the UMA
                            ' or minimum wage when that factor is not positive), doubled, spread
                            ' over the bimonthly days (Dias_Bim) and charged for the days worked.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                fFactorInfonavit = gPARAMS02.FactorSubcidio
                                oConcepto.Total = (fFactorInfonavit * mTRABAJADOR.ValorCredito * 2 / oPeriodo.Dias_Bim * Dias)
                                DT = CDbl(fFactorInfonavit * mTRABAJADOR.ValorCredito) / 30
                            Else
                                UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' Example: UMA 100, ValorCredito 30, Dias_Bim 61 and 15 days give
                                ' 6000 / 61 * 15, about 1475.41.
                                oConcepto.Total = (UMA * mTRABAJADOR.ValorCredito * 2 / oPeriodo.Dias_Bim * Dias)
                                DT = (UMA * mTRABAJADOR.ValorCredito) / 30
                            End If
                        End If
                    End If
                Else
                    oConcepto.Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            ' Rethrown after the message, so callers see a failed credit calculation.
            Throw
        End Try
    End Function


    ''' <summary>
    ''' A total is written only when the concept is captured; otherwise 56B keeps its current value.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Runs without checking Capturado and takes the first nonzero Cap field; if all
                ' three are 0, the 56A total is left as it was.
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

End Class
